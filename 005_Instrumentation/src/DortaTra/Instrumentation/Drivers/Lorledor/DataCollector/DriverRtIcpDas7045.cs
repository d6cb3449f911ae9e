using System;
using System.Collections.Generic;
using System.Linq;
using Instrumentation.Drivers;
using DortaTra.DataStructures.Instrumentation.Drivers;
using DortaTra.DataStructures.Statuses;
using DortaTra.Database;
using DortaTra.Database.DataSets;
using DortaTra.Database.Instrumentation.Devices;
using DortaTra.Database.Statuses;
using LORLEDOR.Core;
using LORLEDOR.DataStructures;
using LORLEDOR.Instrument.Class.IcpDas_7045;
using LORLEDOR.Instrument.Class.DconPoint;

namespace DortaTra.Instrumentation.Drivers.Lorledor.DataCollector
{
    /// <summary>
    /// Main class for driver to record statuses into the database from ICPDas 7045.
    /// </summary>
    public class DriverRtIcpDas7045 : DriverRtIcpDasBase
    {
        /// <summary>
        /// Number of digital out channels to be recorded.
        /// </summary>
        public const ushort DigitalOutChannelCount = 16;

        /// <summary>
        /// A line of text that gives information about the possible status of the digital out lines on the device.
        /// </summary>
        public const string DigitalOutLineString = "Digital_Out Line {0:D3}";

        /// <summary>
        /// A line of text in the device list of info for where each relay output line is attached.
        /// </summary>
        public const string DigitalOutChannelLineNumberString = "Digital_Out Channel {0} Line Number";

        /// <summary>
        /// A line of text in the device list for the power on output of a specific relay.
        /// </summary>
        public const string DigitalOutPowerOnString = "Digital_Out PowerOn {0}";

        /// <summary>
        /// A line of text in the device list of the safe output of a specific relay.
        /// </summary>
        public const string DigitalOutSafeValueString = "Digital_Out Safe {0}";

        /// <summary>
        /// A line of text in the device list of the current output of a specific relay.
        /// </summary>
        public const string DigitalOutChannelOnString = "Digital_Out Channel {0} On";

        /// <summary>
        /// The xml string identifier used to locate a status key that controls the state of a relay.
        /// </summary>
        public const string ParamRelayStatusFormatKey = "relay_{0:00}_status";

        /// <summary>
        /// One-based key for each relay's power-on and safe value. The value must equal "True" to
        /// switch the output on.
        /// </summary>
        public const string ParamOutputValueFormatKey = "output_value_{0:00}";

        /// <summary>
        /// The system module name of this device.
        /// Note: not for string comparison - used to find supportable module IDs.
        /// </summary>
        public const string SupportedModuleName = "7045";

        public const bool WatchdogEnabledDefault = false;
        public const string WatchdogEnabledKey = "Watchdog";

        /// <summary>
        /// Watchdog timeout in milliseconds, applied whenever the device reports a different value.
        /// </summary>
        private const int DefaultWatchdogTimeout = 25000;
        private const string WatchdogEnabledSettingKey = "Watchdog Enabled";
        private const string WatchdogTimeoutSettingKey = "Watchdog Timeout";
        private const string WatchdogAutoResetSettingKey = "Watchdog Auto Reset";

        /// <summary>
        /// The last relay state sent for each channel, used to send only changes unless an update
        /// is forced.
        /// </summary>
        private readonly bool[] lastSavedOutputs;

        protected IcpDas7045Point Dcon7045Point => InstrumentPoint as IcpDas7045Point;

        /// <summary>
        /// Constructs a new driver for the ICPDas 7045.
        /// </summary>
        public DriverRtIcpDas7045()
        {
            lastSavedOutputs = new bool[DigitalOutChannelCount];
        }

        public override string ExpectedModuleName => SupportedModuleName;

        /// <summary>
        /// Gets the full list of default settings for this driver that are to be stored in the database as instrument point settings.
        /// This includes all of the settings for the actual collection point.
        /// </summary>
        public static IEnumerable<KeyValuePair<string, string>> GetDefaultSettings(int slaveAddress)
        {
            var settings = new List<KeyValuePair<string, string>>
            {
                new KeyValuePair<string, string>(InstrumentTypeSettingKey, InstrumentType.ImportedData.ToString()),
                new KeyValuePair<string, string>(DataCollectorInstrumentPointSettingKey, DataCollectorIcpDas7045PointKeyValue),
                new KeyValuePair<string, string>(DataCollectorDriverSettingKey, DataCollectorDcon7045DriverKeyValue),

                new KeyValuePair<string, string>(SlaveAddressSettingKey, slaveAddress.ToString()),
                new KeyValuePair<string, string>(WatchdogAutoResetSettingKey, true.ToString()),
            };

            // Keys use the one-based three-digit channel, while line numbers stay zero-based. For
            // example, i = 0 gives "Digital_Out Channel 001 Line Number" = "0".
            for (ushort i = 0; i < DigitalOutChannelCount; i++)
            {
                var channel = (i + 1).ToString("000");
                settings.Add(new KeyValuePair<string, string>(string.Format(DigitalOutChannelLineNumberString, channel), i.ToString()));

                settings.Add(new KeyValuePair<string, string>(string.Format(DigitalOutChannelOnString, channel), "False"));
            }

            return settings;
        }

        /// <summary>
        /// Checks for any setting changes in the loaded driver configuration, and applies them to the instrument point.
        /// These will be lost when the instrument is restarted, so permanent changes should be saved to the
        /// instrument point settings prior to starting the instrument driver.
        /// </summary>
        public override void CheckForUpdatedSettings()
        {
            base.CheckForUpdatedSettings();

            // Watchdog, output defaults and relay states are reapplied after any configuration
            // check.
            DeviceUpdate();
        }
        protected override void DeviceConnected()
        {
            // Reconnection resets the device, so all output configuration is sent again.
            DeviceUpdate();
        }
        protected override void OnUpdateStatus(DriverMsgRtUpdateStatus msgUpdateStatus)
        {
            UpdateRelays();
        }
        /// <summary>
        /// Saves data objects to the database.
        /// </summary>
        /// <param name="channelDataDictionary">Channel number and data as string value</param>
        /// <param name="deviceStatus">The status of the connected device</param>
        /// <param name="writer">The DriverRtDataSetWriterCollection from base class.</param>
        /// <param name="stopBufferDownload">Whether or not to continue downloading buffer.</param>
        /// <param name="timestamp">Timestamp for the data to be written as</param>
        /// <param name="enabledChannels">A list that is set to true/false depending on whether or not a particular channel is enabled.
        /// Note that this can include statuses that are always enabled, such as the status of instrument power.
        /// In order to maintain backwards compatibility, this parameter is optional. 
        /// Future devices should use this parameter instead of driver-specific settings that do the same thing.</param>
        /// <returns>If the data was successfully saved</returns>
        protected override bool SaveData(IDictionary<int, string> channelDataDictionary, IDeviceStatus deviceStatus, ref DataSetWriter writer, ref bool stopBufferDownload, ref DateTime timestamp, IList<bool> enabledChannels)
        {
            /*
             * Update the relays. We choose to do this on the dataCollector timer -
             * it could have been done on the ModeFeatures timer as long as the local lastUpdatedCache is shared between
             * the two. However, we need to call updateRelays on this collector timer anyway
             * to update 7045RelayX SlaveAddress ASCII RecordState and Status, so Spyglass shows this
             * driver as running. Spyglass would believe the driver was shutdown if updateRelays wasn't
             * called on the collector timer. (It's timed on a 10 second offset, so it will be a few
             * seconds late in updating regardless.)
             */
            UpdateRelays(forceUpdate: true);

            // Status is handled one module higher than normal to allow pass-through on non-relay parameters
            return false;
        }

        protected override bool MissingRecords(DateTime currentSampleDateTime)
        {
            return false;
        }

        protected override void StartDataBufferDownload(DateTime start, DateTime end)
        {
            throw new NotImplementedException("StartDataBufferDownload has not been implemented for ICPDas 7045.");
        }

        /// <summary>
        /// This method looks at the status key for each relay, determines whether the relay should be on
        /// based on status, and sets the next relay output.
        /// </summary>
        // ReSharper disable once TooManyDeclarations
        protected void UpdateRelays(bool forceUpdate = false)
        {
            // If the driver is not initialized, we will get an exception when trying to communicate to the device.
            if (DriverState == DriverState.Stopped)
                return;

            var didFindUpdates = new List<KeyValuePair<ushort, bool>>();

            for (ushort i = 0; i < DigitalOutChannelCount; i++)
            {
                // Get status key for a relay channel
                var key = string.Format(ParamRelayStatusFormatKey, i + 1);
                var relayStatusConfig = m_cfgDriver.Parameters[key];
                if (relayStatusConfig == null)
                    continue;

                StatusKey relayCtrlStatus = null;
                // If parsing fails, the key stays null, which is expected to find no status and so
                // leaves the relay off.
                StatusKey.TryParse(relayStatusConfig.Value, ref relayCtrlStatus);

                // Get the actual state of the status key.
                var relayStatus = StatusServices.AllStateStatuses.GetItemByStatusKey(relayCtrlStatus);

                // If there is no status key set, relay should be off, otherwise look at its value.
                var relayShouldBeOn = false;
                if (relayStatus != null)
                    relayShouldBeOn = relayStatus.IsActive();

                // Now that we know the state of the key, we check to see if it's a different than the last
                // state set on the hardware. If it is, we queue up the change.
                if (relayShouldBeOn != lastSavedOutputs[i] || forceUpdate)
                {
                    lastSavedOutputs[i] = relayShouldBeOn;
                    didFindUpdates.Add(new KeyValuePair<ushort, bool>((ushort)(i + 1), relayShouldBeOn));
                }
            }

            // If we found changed states, we send this next series of config values to the device.
            if (didFindUpdates.Any())
                SetDigitalOutputs(didFindUpdates);
        }


        //---------------------------------------------------------
        // Private Methods
        //---------------------------------------------------------  

        /// <summary>
        /// Changes the first n output lines of the ICPDas 7045.
        /// </summary>
        /// <param name="relayStates">The relay channel/state of each relay that needs to be updated </param>
        private void SetDigitalOutputs(IEnumerable<KeyValuePair<ushort, bool>> relayStates)
        {
            // Keys use three-digit one-based channels to match the "Channel nnn On" settings built
            // in GetDefaultSettings.
            var settings = relayStates.Select(relayState => new KeyValuePair<string, string>(string.Format(DigitalOutChannelOnString, relayState.Key.ToString("000")), relayState.Value.ToString()));

			// Save to device
			InstrumentPoint.ChangeSettings(settings);

			// Save to database
			InstrumentPoint.SaveSettings();
        }

        private void DeviceUpdate()
        {
            // The watchdog and outputs are configured before the relays are written, and the
            // relays are then forced so the device matches the statuses.
            SetupWatchDog();
            SetupOutputs();
            UpdateRelays(forceUpdate:true);
        }

        /// <summary>
        /// Configures the watchdog based on the xml config.
        /// </summary>
        private void SetupWatchDog()
        {
            var settings = new List<KeyValuePair<string, string>>();
            // Anything except exactly "True" is treated as disabled.
            var status = DriverConfig.Parameters.get_Param(WatchdogEnabledKey) == bool.TrueString;
            if (!status.Equals(Dcon7045Point?.watchdogConfig?.Enabled))
                settings.Add(new KeyValuePair<string, string>(WatchdogEnabledSettingKey, status.ToString()));

            // A missing point or watchdog config compares as 0, so the timeout is always sent in
            // that case.
            if (DefaultWatchdogTimeout != Convert.ToInt32(Dcon7045Point?.watchdogConfig?.Timeout.TotalMilliseconds ?? 0))
                settings.Add(new KeyValuePair<string, string>(WatchdogTimeoutSettingKey, DefaultWatchdogTimeout.ToString()));

            if (settings.Count > 0)
                InstrumentPoint.ChangeSettings(settings);
        }

        /// <summary>
        /// Configures the power up and safe values for outputs
        /// </summary>
        private void SetupOutputs()
        {
            var currentSettings = new List<KeyValuePair<string, string>>();
            var safeSettings = new List<KeyValuePair<string, string>>();

            for (var i = 0; i < DigitalOutChannelCount; i++)
            {
                // Power-on and safe values are both set to the same configured state. These keys
                // use zero-based three-digit indexes.
                var status = m_cfgDriver.Parameters.get_Param(string.Format(ParamOutputValueFormatKey, i + 1)) == bool.TrueString;
                currentSettings.Add(new KeyValuePair<string, string>(string.Format(DigitalOutPowerOnString, i.ToString("D3")), status.ToString()));
                safeSettings.Add(new KeyValuePair<string, string>(string.Format(DigitalOutSafeValueString, i.ToString("D3")), status.ToString()));
            }

            InstrumentPoint.ChangeSettings(currentSettings);
            InstrumentPoint.ChangeSettings(safeSettings);
        }
    }
}
