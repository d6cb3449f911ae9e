using LORLEDOR.Communication;
using LORLEDOR.DataStructures;
using System;

namespace LORLEDOR.Instrument.Driver
{
    /// <summary>
    /// An instrument driver plug-in, found by the DriverManager in the LORLEDOR.Instrument.Driver.*.dll
    /// files and tried against a connection by its compatibility.
    /// </summary>
    public interface IDriver : IDisposable
    {
        /// <summary>
        /// Binds the driver to a connection and the instrument's address on it; throws when the
        /// connection is of a kind the driver cannot use.
        /// </summary>
        void LoadDriver(ICommunicationConnection connection, int slaveAddress);

        /// <summary>
        /// How well the instrument on the loaded connection fits this driver.
        /// </summary>
        CompatibilityMatch GetDriverCompatibility(Type retryExcludedException = null);
    }
}
