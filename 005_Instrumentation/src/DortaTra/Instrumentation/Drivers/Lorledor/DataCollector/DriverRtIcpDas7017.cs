using System;
using System.Collections.Generic;
using System.Linq;
using System.Text.RegularExpressions;
using Instrumentation.Devices;
using Instrumentation.Drivers;
using DortaTra.Core;
using DortaTra.DataStructures.DataSets;
using DortaTra.Database.DataSets;
using DortaTra.Database.Instrumentation.Devices;
using DortaTra.Database.Locations;
using LORLEDOR.Core;
using LORLEDOR.DataStructures;

namespace DortaTra.Instrumentation.Drivers.Lorledor.DataCollector
{
    /// <summary>
    /// Driver for the eight-channel analog module. Each channel is configured through driver
    /// parameters keyed by a two-digit channel number, read into sensor scaling info and input
    /// settings.
    /// </summary>
    public class DriverRtIcpDas7017 : DriverRtIcpDasBase
    {
        public const ushort AnalogChannelCount = 8;
        /// <summary>
        /// Format keys take the one-based channel number, so channel 3 gives "analog_03_location".
        /// </summary>
        public const string ParamAnalogRecordAtInstrumentLocationFormatKey = "analog_{0:00}_record_at_instrument_location";
        public const bool ParamAnalogRecordAtInstrumentLocationDefault = true;
        public const string ParamAnalogLocationFormatKey = "analog_{0:00}_location";
        public const string ParamAnalogDataTypeFormatKey = "analog_{0:00}_data_type";
        public const string ParamAnalogDataMinFormatKey = "analog_{0:00}_data_min";
        public const double ParamAnalogDataMinDefault = 0;
        public const string ParamAnalogDataMaxFormatKey = "analog_{0:00}_data_max";
        public const double ParamAnalogDataMaxDefault = 100;
        public const string ParamAnalogDataUnitsFormatKey = "analog_{0:00}_data_units";
        public const string ParamAnalogDeviceFormatKey = "analog_{0:00}_device";

        /// <summary>
        /// Used with a one-based channel, so channel 1 gives "Analog Channel 001 " followed by the
        /// setting name.
        /// </summary>
        private const string ChannelsString = "Analog Channel 00{0} ";
        private const string LineNumberString = "Line Number";
        private const string ScalarString = "Scalar";
        private const string OffsetString = "Offset";

	    #region Properties
        private const string SupportedModuleName = "7017";
        public override string ExpectedModuleName => SupportedModuleName;
        #endregion

        #region Fields
        /// <summary>
        /// Indexed by channel minus one. A null entry means no device model is configured, and such
        /// channels are skipped when saving.
        /// </summary>
        private readonly AnalogSensorInfo[] m_arrSensorInfos = new AnalogSensorInfo[AnalogChannelCount];

        /// <summary>Channel input settings for each analog channel</summary>
        protected InstrumentDataInputSettings[] m_inputAnalogChannels = new InstrumentDataInputSettings[AnalogChannelCount];
        #endregion


        #region Methods

        /// <summary>Initialize each analog channel to be recording no data</summary>
        protected virtual void InitDataStatuses()
        {
            //Record the fact that each channel is not collecting data
            var dataSet = new DataSetWriter
            {
                InstrumentContactID = m_statusContact.ContactID,
                InstrumentID = m_statusContact.InstrumentID,
                DataCollectionType = DataCollectionTypes.Continuous,
            };
            // One timestamp is shared by every channel status written in this pass, so they all
            // carry the same time.
            var dateTime = DateTime.Now;
            for (var i = 0; i < m_inputAnalogChannels.Length; i++)
            {
                // Channels without settings, disabled channels or channels without sensor info
                // keep no Collecting status. The reset below then marks them NotCollecting.
                if (m_inputAnalogChannels[i] == null
                    || !m_inputAnalogChannels[i].Enabled
                    || m_arrSensorInfos[i] == null)
                    continue;

                // Copies the channel's location, type and units into the shared writer, so the
                // status lands on that channel's data set.
                m_inputAnalogChannels[i].CopySettingsTo(dataSet);
                dataSet.WriteStatus(DataCollectionState.Sampling, dateTime);
            }

            //Reset all other analog statuses to be DataCollectionState.Suspended
            DataSetServices.ResetInstrumentContactStatusesNotIn(m_cfgContact.ContactID, dataSet.DataSetsLastWrittenTo);
            // The status changes above can alter the instrument's alarm state, so it is recomputed
            // after the reset.
            UpdateInstrumentAlarmStatus();
        }

        /// <summary>Save data to the database</summary>
        /// <param name="channelDataDictionary">Channel number and data as string value</param>
        /// <param name="deviceStatus">The status of the connected device</param>
        /// <param name="writer">The InstrumentServices.Devices.SaveData object to write the data into.</param>
        /// <param name="stopBufferDownload"></param>
        /// <param name="timestamp">Timestamp for the data to be written as</param>
        /// <param name="enabledChannels"></param>
        /// <returns>If the data was successfully saved</returns>
        protected override bool SaveData(IDictionary<int, string> channelDataDictionary, IDeviceStatus deviceStatus, ref DataSetWriter writer, ref bool stopBufferDownload, ref DateTime timestamp, IList<bool> enabledChannels)
        {
            // Both contacts are needed to resolve the instrument and location. Without them
            // nothing is written and the sample counts as not saved.
            if (m_cfgContact == null || m_statusContact == null)
                return false;
            try
            {
                var instrument = InstrumentServices.Items.GetItemById(m_statusContact.InstrumentID);
                if (instrument == null)
                    return false;

                // Make sure locationID is valid
                var location = LocationServices.Items[writer.LocationID];
                if (location == null)
                    return false;

                // The first point of each sample is the sample time in seconds, written to the
                // location's data set.
                writer.DataType = DataTypes.SampleTime;
                writer.Units = UnitTypes.Seconds;
                // A timestamp that already exists means buffered data overlaps what is stored.
                // Downloading stops so the sample is not written twice.
                if (writer.HasDataPoint(timestamp))
                {
                    stopBufferDownload = true;
                    Log(false, false, string.Format(Strings.RTDuplicateDataPoint, timestamp));
                    return false;
                }

                // Alarm bits are computed once per sample and attached to every point written for
                // it.
                var status = ProcessStatus(deviceStatus.StatusList);

                // record sample time metadata
                var sampleTime = new DataPoint(m_SampleTime, timestamp, status);
                writer.WriteDataPoint(sampleTime);

                foreach (var data in channelDataDictionary)
                {
                    // Analog channels are 1-8, so subtract 1 to get the array index
                    var index = data.Key - 1;
                    // Keys outside 1..8 throw here. The catch below then reports the whole sample
                    // as not saved.
                    var analogSensorInfo = m_arrSensorInfos[index];
                    if (analogSensorInfo == null)
                        continue;

                    var value = double.NaN;
                    // On a parse failure TryParse sets the value to 0, which is outside 2..20, so
                    // the channel is recorded as a sensor failure.
                    double.TryParse(data.Value, out value);
                    m_inputAnalogChannels[index].CopySettingsTo(writer);

                    // Readings from 2.0 to 20.0 are accepted and scaled. Anything else, or a
                    // disabled channel, becomes a sensor-failure status instead of a data point.
                    if (m_inputAnalogChannels[index].Enabled && value >= 2.0 && value <= 20.0)
                    {
                        // Scales linearly from 4-20 mA to the channel's min-max range. For
                        // example, with min 0 and max 100, a 12 mA reading gives 50.
                        value = analogSensorInfo.AnalogToData(value);
                        sampleTime = new DataPoint(value, timestamp, status);
                        writer.WriteDataPoint(sampleTime);
                    }
                    else
                        writer.WriteStatus(DataCollectionState.Suspended, Strings.DataCollectionErrorSensorFailure, timestamp);
                }
            }
            catch (Exception)
            {
                // Any failure, including lookups and writes, is reported only as an unsaved
                // sample. The exception is not logged here.
                return false;
            }
            return true;
        }

        protected override bool MissingRecords(DateTime currentSampleDateTime)
        {
            // This module keeps no buffered history, so gaps are never reported as missing.
            return false;
        }

        protected override void StartDataBufferDownload(DateTime start, DateTime end)
        {
            throw new NotImplementedException("StartDataBufferDownload has not been implemented on ICPDas 7017.");
        }

        /// <summary>
        /// Gets the full list of default settings for this driver that are to be stored in the database as instrument point settings.
        /// This includes all of the settings for the actual collection point.
        /// </summary>
        public static IEnumerable<KeyValuePair<string, string>> GetDefaultSettings(int slaveAddress)
        {
            // Default point settings for a new instrument at the given slave address, plus
            // per-channel line, scalar and offset entries.
            var settings = new List<KeyValuePair<string, string>>
            {
                new KeyValuePair<string, string>(InstrumentTypeSettingKey, InstrumentType.ImportedData.ToString()),
                new KeyValuePair<string, string>(DataCollectorInstrumentPointSettingKey, DataCollectorIcpDas7017PointKeyValue),
                new KeyValuePair<string, string>(DataCollectorDriverSettingKey, DataCollectorDcon7017DriverKeyValue),

                new KeyValuePair<string, string>(SlaveAddressSettingKey, slaveAddress.ToString()),
            };

            // add driver params as default point settings and remember the default params values
            settings.AddRange(GenerateIcpDas7017ChannelSettings());

            return settings;
        }

        /// <summary>
        /// Checks for updated settings and handles them properly. Should be called periodically
        /// to adjust for updates that may have been made.
        /// </summary>
        public override void CheckForUpdatedSettings()
        {
            // Sensor infos are rebuilt before the base class compares sample time and address, so
            // they follow the latest parameters.
            SetSensorInfos();

            base.CheckForUpdatedSettings();
        }

        protected override bool Initialize()
        {
            // Sensor setup needs the base initialization to have loaded the driver and contact
            // configuration. It runs only if that succeeded.
            var success = base.Initialize();
            if (success)
                SetSensorInfos();

            return success;
        }

        /// <summary>
        /// Rebuilds scaling and input settings for all eight channels from the driver parameters,
        /// then rewrites the data statuses.
        /// </summary>
        private void SetSensorInfos()
        {
            m_statusContact.InstrumentID = GetInstrumentId();

            //Get all sensor info - this will need to be updated whenever these settings are updated if we allow them to be
            foreach (var channel in Enumerable.Range(1, AnalogChannelCount))
            {
                AnalogSensorInfo sensor;
                var key = string.Format(ParamAnalogDeviceFormatKey, channel);
                // A blank or whitespace-only device model leaves the channel with no sensor info,
                // so its data is skipped.
                var model = m_cfgDriver.Parameters.get_Param(key).Trim();

                if (string.IsNullOrEmpty(model))
                    sensor = null;
                else
                {
                    key = string.Format(ParamAnalogDataMinFormatKey, channel);
                    var min = ExpressConvert.StringToFloat(m_cfgDriver.Parameters.get_Param(key), true);

                    key = string.Format(ParamAnalogDataMaxFormatKey, channel);
                    var max = ExpressConvert.StringToFloat(m_cfgDriver.Parameters.get_Param(key), true);

                    key = string.Format(ParamAnalogDataUnitsFormatKey, channel);
                    var units = new Units(m_cfgDriver.Parameters.get_Param(key));

                    key = string.Format(ParamAnalogDataTypeFormatKey, channel);
                    var type = new DataType(m_cfgDriver.Parameters.get_Param(key));

                    // Input is fixed at a 4-20 mA range, mapped onto the configured min and max.
                    sensor = new AnalogSensorInfo(null, model, 4, 20, UnitTypes.Milliamps, min, max, units, type);
                }
                m_arrSensorInfos[channel - 1] = sensor;

                var location = m_cfgContact.LocationID;
                key = string.Format(ParamAnalogRecordAtInstrumentLocationFormatKey, channel);
                var recordAtInstrumentLocation = m_cfgDriver.Parameters.get_Param(key);
                // The channel records at the instrument's location unless the flag is empty or
                // "0". If the per-channel location does not parse, it becomes 0.
                if (recordAtInstrumentLocation.Length <= 0 || recordAtInstrumentLocation.Equals("0"))
                {
                    key = string.Format(ParamAnalogLocationFormatKey, channel);
                    var locIdAsString = m_cfgDriver.Parameters.get_Param(key);
                    int.TryParse(locIdAsString, out location);
                }

                var keyDevice = string.Format(ParamAnalogDeviceFormatKey, channel);
                var analogDevice = m_cfgDriver.Parameters.get_Param(keyDevice);

                var inputSettings = new InstrumentDataInputSettings
                {
                    Enabled = !string.IsNullOrEmpty(analogDevice),
                    InstrumentChannel = (short)channel,
                    LocationID = location,
                    AggregateType = AggregateFunctionTypes.None,
                    VirtualFlag = false,
                };

                if (sensor != null)
                {
                    inputSettings.DataType = sensor.DataType;
                    inputSettings.Units = sensor.DataUnits;
                }

                m_inputAnalogChannels[channel - 1] = inputSettings;

                // Runs once per channel, so earlier passes see later channels still holding their
                // previous settings.
                InitDataStatuses();
            }
        }

        private static IEnumerable<KeyValuePair<string, string>> GenerateIcpDas7017ChannelSettings(ushort channelStart = 0, ushort channelEnd = AnalogChannelCount)
        {
            IList<KeyValuePair<string, string>> settings = new List<KeyValuePair<string, string>>();

            for (ushort i = channelStart; i < channelEnd; i++)
            {
                // Line numbers are zero-based while the label is one-based, so channel 001 maps to
                // line "0".
                settings.Add(new KeyValuePair<string, string>(string.Format(ChannelsString + LineNumberString, i + 1), i.ToString()));
                settings.Add(new KeyValuePair<string, string>(string.Format(ChannelsString + ScalarString, i + 1), "1"));
                settings.Add(new KeyValuePair<string, string>(string.Format(ChannelsString + OffsetString, i + 1), "0"));
            }
            return settings;
        }

        /// <summary>
        /// The 7017 alarms can be tied to high/low alarms on other channels for additional flexibility.
        /// We will trigger alarm statuses if the low/high device limits are exceeded.
        /// This also means we cannot record the data bits for low/high limits on the actual analog channels.
        ///
        /// Scenario: Analog03 is reading a +/- 20" flow. We want to record the +/- instead of just
        /// recording the flow alarms.
        /// 
        /// First we set up an algorithm on Algo01 such as:
        /// Y=-(X&lt;-20)+(X&gt;20)
        /// 
        /// Analog03 is set up with the +/- flow, and Algo01 will have a value of -1 when the flow is
        /// positive and +1 when the flow is negative.
        /// 
        /// Now we edit the Analog03 Low/High device alarms to only be triggered on alarms 33 &amp; 34,
        /// which correspond to Algorithm 01.
        /// </summary>
        /// <param name="statusList">Query string response from the 7017 GetStatus method (7017 status)</param>
        /// <returns></returns>
        private Status ProcessStatus(IEnumerable<KeyValuePair<string, bool>> statusList)
        {
            // An alarm counts only when it is reported on an enabled analog line. Alarms from
            // other lines are ignored.
            var analogLowAlarmOccurred = IsStatusRelevant(statusList, "Low Device Limit Exceeded");
            var analogHighAlarmOccurred = IsStatusRelevant(statusList, "High Device Limit Exceeded");

            var statusBits = StatusBits.None;

            if (analogLowAlarmOccurred)
                statusBits |= StatusBits.ThresholdLow;

            if (analogHighAlarmOccurred)
                statusBits |= StatusBits.ThresholdHigh;

            return new Status(statusBits);
        }

        private bool IsStatusRelevant(IEnumerable<KeyValuePair<string, bool>> statusList, string statusString)
        {
            var lowLimitExceeded = statusList.Where(status => status.Key.Contains(statusString));
            // Takes the first three-digit run in the status text as the one-based line number.
            var rx = new Regex("[0-9][0-9][0-9]");
            foreach (var status in lowLimitExceeded)
            {
                var line = rx.Match(status.Key);
                var ai = -1;
                Int32.TryParse(line.Value, out ai);
                // A line with no digits parses to 0 and is skipped. A line number above 8 is not
                // an analog channel and is skipped.
                if (ai > 0 && ai <= m_inputAnalogChannels.Length
                    && m_inputAnalogChannels[ai - 1].Enabled)
                    return true;
            }
            return false;
        }
        #endregion
    }
}
