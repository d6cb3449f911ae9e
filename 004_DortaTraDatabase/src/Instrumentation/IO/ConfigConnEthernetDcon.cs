/*
 * DCON over Ethernet settings: default port 10001 and at most 8 instruments per connection.
 */
using System.Net;
using DortaTra.DataStructures.Instrumentation.IO;

namespace DortaTra.Database.Instrumentation.IO
{
    public class ConfigConnEthernetDcon : ConfigConnEthernet
    {  
        public const ushort MaxDCONInstruments = 8;
        public const ushort DefaultPort = 10001;

        #region Public 

        // init members
        public ConfigConnEthernetDcon() : this(IPAddress.Parse("0.0.0.0"))
        { }

        public ConfigConnEthernetDcon(IPAddress ipAddress) : this(ipAddress, ConfigConnEthernetDcon.DefaultPort)
        { }

        public ConfigConnEthernetDcon(IPAddress ipAddress, int iPort)
        {
            this.IPAddress      = ipAddress;
            this.Port           = iPort;
            this.WasModified    = false;
        }

        // ConfigConn methods
        public override ConnectionType ConnectionType
        {
            get { return ConnectionType.DconEthernet; }
        }

        public override ushort MaxInstruments
        {
            get { return ConfigConnEthernetDcon.MaxDCONInstruments; }
        }

        #endregion Public
    }
}
