/*
 * Creates a Dcon connection point over Ethernet in the instrument controller and reports IP
 * address or port changes so that OnOpen can update it.
 */
using System.Collections.Generic;
using ExpressDconTester.ExpressWrappers;
using DortaTra.Database.Instrumentation.IO;
using DortaTra.DataStructures.Instrumentation.IO;

namespace DortaTra.Instrumentation.IO.DataCollector
{
    /// <summary>
    /// Dcon Ethernet connection
    /// </summary>
    public class IoConnDconEthernet : IoConnDconBase
    {
        #region Private Constants

        private const string DconConnectionBaseName = "DconEthernetConn";
        /// <summary>
        /// Static across instances, so each new connection gets a distinct name: the first is
        /// DconEthernetConn1 and the next DconEthernetConn2. Nothing here lowers the count when a
        /// connection goes away.
        /// </summary>
        private static int dconEthernetConnectionsCount = 1;

        #endregion Private Constants
        #region Constructors

        public IoConnDconEthernet(ConfigConn cfgConn) : base(cfgConn)
        {
            // Runs after the base constructor has registered this connection; a config that is not
            // ConfigConnEthernet leaves ConnectionPoint null.
            ConnectionPoint = Initialize(cfgConn as ConfigConnEthernet);
        }

        private LORLEDOR.Communication.IConnectionPoint Initialize(ConfigConnEthernet cfgConnEthernet)
        {
            if (cfgConnEthernet == null)
            {
                return null;
            }

            // Registers the point with the configured IP address and port, plus the watchdog
            // defaults from the Dcon base class, all converted to strings.
            return InstrumentControllerService.InstrumentController.AddConnection(
                DconConnectionBaseName + dconEthernetConnectionsCount++,
                LORLEDOR.Core.ConnectionTypes.IcpDasDcon,
                new[]
                {
                    new KeyValuePair<string, string>(IPAddressSettingKey, cfgConnEthernet.IPAddress.ToString()),
                    new KeyValuePair<string, string>(PortSettingKey, cfgConnEthernet.Port.ToString()),
                    new KeyValuePair<string, string>(WatchDogEnabledSettingKey, DefaultWatchDogEnabled.ToString()),
                    new KeyValuePair<string, string>(WatchDogHostOkayFrequencySettingKey, DefaultWatchDogHostOKFrequency.ToString())
                });
        }

        protected override IEnumerable<KeyValuePair<string, string>> ChangeConnectionSettings(ConfigConn configConn)
        {
            // Check IP Address and port number to see if there are new values.
            IList<KeyValuePair<string, string>> newConnectionSettings = new List<KeyValuePair<string, string>>();
            // Only a ConfigConnEthernetDcon config is compared, and only once a connection point
            // exists; otherwise the empty list tells OnOpen that nothing changed.
            var tempEthernetConn = configConn as ConfigConnEthernetDcon;
            if (tempEthernetConn != null && ConnectionPoint != null)
            {
                var ipAddress = tempEthernetConn.IPAddress.ToString();
                // Each differing value adds one pair, so a change to both address and port yields
                // two pairs.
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

        #endregion Constructors
    }
}
