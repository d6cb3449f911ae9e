using Logging;
using System.Net;

namespace DortaTra.Database
{
    public class ConfigConnWebsocket : DortaTra.Database.Instrumentation.IO.ConfigConnEthernet
    {
        public const ushort MaxWebsocketInstruments = 1;
        public const ushort DefaultPort = 8181;

        public ConfigConnWebsocket() : this(IPAddress.Parse("0.0.0.0"))
        {         
        }

        public ConfigConnWebsocket(IPAddress ipAddress):this(ipAddress, DefaultPort)
        {
        }
        public ConfigConnWebsocket(IPAddress ipAddress, int iPort)
        {
            IPAddress = ipAddress;
            Port = iPort;
            // Cleared after the address and port are assigned, so a newly built config starts out
            // unmodified.
            WasModified = false;
        }

        public override ushort MaxInstruments => MaxWebsocketInstruments;
        public override DataStructures.Instrumentation.IO.ConnectionType ConnectionType => DataStructures.Instrumentation.IO.ConnectionType.Websocket;
    }
}
