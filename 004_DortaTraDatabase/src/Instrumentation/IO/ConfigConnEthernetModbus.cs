using DortaTra.DataStructures.Instrumentation.IO;

namespace DortaTra.Database.Instrumentation.IO
{
    public class ConfigConnEthernetModbus : ConfigConnEthernet
    {   
        #region Public 

        // init members
        public ConfigConnEthernetModbus() : base()
        { }

        // ConfigConn methods
        public override ConnectionType ConnectionType
        {
            get { return ConnectionType.ModbusEthernet; }
        }

        #endregion Public
    }
}
