/*
 * DCON serial settings: reports the DconSerial type and caps a connection at 8 instruments; all
 * other behaviour comes from ConfigConnSerial.
 */
using DortaTra.DataStructures.Instrumentation.IO;

namespace DortaTra.Database.Instrumentation.IO
{
    public class ConfigConnSerialDcon : ConfigConnSerial
    {
        public const ushort MaxDCONInstruments = 8;

        #region Public 

        // ConfigConn methods
        public override ConnectionType ConnectionType
        {
            get { return ConnectionType.DconSerial; }
        }

        public override ushort MaxInstruments
        {
            get { return ConfigConnSerialDcon.MaxDCONInstruments; }
        }

        #endregion Public
    }
}
