/*
 * Modbus serial settings, differing from ConfigConnSerial only in reporting the ModbusSerial
 * connection type.
 */
using DortaTra.DataStructures.Instrumentation.IO;

namespace DortaTra.Database.Instrumentation.IO
{
    public class ConfigConnSerialModbus : ConfigConnSerial
    {
        #region Public 

        // ConfigConn methods
        public override ConnectionType ConnectionType
        {
            get { return ConnectionType.ModbusSerial; }
        }

        #endregion Public
    }
}
