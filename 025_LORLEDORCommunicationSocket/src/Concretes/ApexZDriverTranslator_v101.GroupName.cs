namespace LORLEDOR.Communication.Socket.Concretes
{
    using System;
    using LORLEDOR.Communication.Socket.Interfaces;
#if SANDBOX_MODE
#else
    using ApexZDriver.v101;
#endif

    /// <summary>
    ///     The class <c>ApexZDriverTranslator_v101</c> is the concrete 
    ///     implementation of the methods defined in the interface <see cref="IApexZDriverTranslator"/>
    ///     to communicate with the ApexZDriver v1.0.1.
    /// </summary>
    public partial class ApexZDriverTranslator_v101 : IApexZDriverTranslator, IDisposable
    {
        public enum GroupName
        {
            Calibration,
            CurrentSettings,
            Status,
            DataRecord
        }
    }
}
