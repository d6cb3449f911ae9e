/*
 * Creates a Dcon connection point on a serial COM port in the instrument controller and reports a
 * changed port so that OnOpen can update it.
 */
using System.Collections.Generic;
using ExpressDconTester.ExpressWrappers;
using DortaTra.Database.Instrumentation.IO;
using DortaTra.DataStructures.Instrumentation.IO;

namespace DortaTra.Instrumentation.IO.DataCollector
{
    /// <summary>
    /// Dcon RS-485 connection
    /// </summary>
    public class IoConnDconSerial : IoConnDconBase
    {
        #region Private Constants

        private const string DconConnectionBaseName = "DconSerialConn";
        /// <summary>
        /// Shared across instances to name the points DconSerialConn1, DconSerialConn2 and so on.
        /// </summary>
        private static int dconSerialConnectionsCount = 1;
        /// <summary>
        /// Turns the configured port number into the name sent to the controller; for example, 3
        /// becomes COM3.
        /// </summary>
        private const string ComPortFormat = "COM{0}";

        #endregion Private Constants
        #region Constructors

        public IoConnDconSerial(ConfigConn cfgConn) : base(cfgConn)
        {
            // A config that is not ConfigConnSerial leaves ConnectionPoint null.
            ConnectionPoint = Initialize(cfgConn as ConfigConnSerial);
        }

        private LORLEDOR.Communication.IConnectionPoint Initialize(ConfigConnSerial configConnDconSerial)
        {
            if (configConnDconSerial == null)
            {
                return null;
            }

            // Sends the formatted COM port name and the Dcon watchdog defaults as string settings.
            return InstrumentControllerService.InstrumentController.AddConnection(
                DconConnectionBaseName + dconSerialConnectionsCount++,
                LORLEDOR.Core.ConnectionTypes.IcpDasDconSerial,
                new[]
                {
                    new KeyValuePair<string, string>(ComPortSettingKey, string.Format(ComPortFormat, configConnDconSerial.ComPort)),
                    new KeyValuePair<string, string>(WatchDogEnabledSettingKey, DefaultWatchDogEnabled.ToString()),
                    new KeyValuePair<string, string>(WatchDogHostOkayFrequencySettingKey, DefaultWatchDogHostOKFrequency.ToString())
                });
        }

        protected override IEnumerable<KeyValuePair<string, string>> ChangeConnectionSettings(ConfigConn configConn)
        {
            // Check Com Port to see if there are new values.
            IList<KeyValuePair<string, string>> newConnectionSettings = new List<KeyValuePair<string, string>>();
            // Only a ConfigConnSerialDcon config with an existing point is checked. The formatted
            // name is compared with the point's ComPort, so a move from port 3 to port 4 yields
            // the single pair Com Port = COM4.
            var tempEthernetConn = configConn as ConfigConnSerialDcon;
            if (tempEthernetConn != null && ConnectionPoint != null)
            {
                var comPort = string.Format(ComPortFormat, tempEthernetConn.ComPort);
                if (!comPort.Equals(ConnectionPoint.ComPort))
                {
                    newConnectionSettings.Add(new KeyValuePair<string, string>(ComPortSettingKey, comPort));
                }
            }
            return newConnectionSettings;
        }

        #endregion Constructors
    }
}
