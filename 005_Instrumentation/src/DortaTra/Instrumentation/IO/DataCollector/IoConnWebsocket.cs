/*
 * Connects data collector drivers through a WebSocket connection point in the instrument
 * controller. It uses fixed default instrument settings and reports IP address or port changes so
 * that OnOpen can update the point.
 */
using System.Collections.Generic;
using ExpressDconTester.ExpressWrappers;
using DortaTra.Database;
using DortaTra.Database.Instrumentation.IO;
using DortaTra.DataStructures.Instrumentation.IO;
using DortaTra.DataStructures.Instrumentation.Drivers;
using DortaTra.Instrumentation.Drivers.Lorledor.DataCollector;

namespace DortaTra.Instrumentation.IO.DataCollector
{
    /// <summary>
    /// WebSocket communications connection class
    /// </summary>
    public class IoConnWebsocket : IoConnDataCollectorBase
    {
        #region Private Member Data

        private const string WebsocketConnectionBaseName = "WebSocketConn";
        /// <summary>
        /// Static counter shared by all instances, giving the names WebSocketConn1, WebSocketConn2
        /// and so on.
        /// </summary>
        private static int webSocketConnectionsCount = 1;

        #endregion Private Member Data

        #region Constructors

        public IoConnWebsocket(ConfigConn cfgConn) : base(cfgConn)
        {
            // A config that is not ConfigConnEthernet leaves ConnectionPoint null, which also
            // makes ChangeConnectionSettings report no changes.
            ConnectionPoint = Initialize(cfgConn as ConfigConnEthernet);
        }

        protected override IEnumerable<KeyValuePair<string, string>> GetDefaultInstrumentSettings(ConfigInstrumentContact instrumentContactConfig)
        {
            // Every instrument gets the same DriverRtApexZ defaults; the contact config is not
            // consulted.
            return DriverRtApexZ.GetDefaultSettings();
        }

        protected override IEnumerable<KeyValuePair<string, string>> ChangeConnectionSettings(ConfigConn configConn)
        {
            // Check IP Address and port number to see if there are new values.
            IList<KeyValuePair<string, string>> newConnectionSettings = new List<KeyValuePair<string, string>>();
            // Only a ConfigConnWebsocket config is compared, and only once a point exists; each
            // differing value adds one pair, so a new port alone gives a single Port pair.
            var tempEthernetConn = configConn as ConfigConnWebsocket;
            if (tempEthernetConn != null && ConnectionPoint != null)
            {
                var ipAddress = tempEthernetConn.IPAddress.ToString();
                if (!ipAddress.Equals(ConnectionPoint.IPAddress))
                {
                    newConnectionSettings.Add(new KeyValuePair<string, string>(IPAddressSettingKey, ipAddress));
                }
                var portNumber = tempEthernetConn.Port.ToString();
                if (!portNumber.Equals(ConnectionPoint.Port))
                {
                    newConnectionSettings.Add(new KeyValuePair<string, string>(PortSettingKey, portNumber));
                }
            }
            return newConnectionSettings;
        }

        /// <summary>
        /// Returns null for a missing or mistyped config without contacting the controller.
        /// </summary>
        private LORLEDOR.Communication.IConnectionPoint Initialize(ConfigConnEthernet cfgConnEthernet)
        {
            if (cfgConnEthernet == null)
            {
                return null;
            }

            // Unlike the Dcon connections, no watchdog settings are sent, only the IP address and
            // port.
            return InstrumentControllerService.InstrumentController.AddConnection(
                WebsocketConnectionBaseName + webSocketConnectionsCount++,
                LORLEDOR.Core.ConnectionTypes.WebSocket,
                new[]
                {
                    new KeyValuePair<string, string>(IPAddressSettingKey, cfgConnEthernet.IPAddress.ToString()),
                    new KeyValuePair<string, string>(PortSettingKey, cfgConnEthernet.Port.ToString())
                });
        }

        #endregion Constructors
    }
}
