/*
 * Turns one raw sample from either of two driver data versions into a device record holding one
 * record per channel. Each public GetDeviceRecordFromRaw overload gathers three inputs:
 * GetSamplesFromRaw lays out particle channels first and up to two valid analog channels after
 * them, each with a string-keyed settings dictionary; GetDeviceStatusFromRaw supplies the status;
 * GetInstrumentSettings collects four timing values. ProcessSample then merges them into a
 * DeviceRecord, looking settings up by the same string keys the builders write. A key renamed on
 * one side alone yields 0 for a timing value and an exception for a channel setting. Callers reach
 * the methods through the lazily created Instance.
 */
namespace LORLEDOR.Communication.Socket
{
    using System;
    using System.Collections.Generic;
    using System.Globalization;
    using System.Linq;
    using LORLEDOR.Core;
    using LORLEDOR.DataStructures;
    using LORLEDOR.Instrument.Driver;
    using ApexZDriver.v200.Concretes;
    using ApexZDriver.v101.Concretes;

    public partial class SocketUtility
    {
        #region Private Fields

        /// <summary>
        /// Backing field for Instance; it stays null until the first read of Instance creates the
        /// object.
        /// </summary>
        private static SocketUtility instance;
        /// <summary>
        /// Number of analog slots scanned after the particle channels; the raw validAnalogs,
        /// analogData and analogLabels arrays are indexed 0 and 1, so each must hold at least this
        /// many entries.
        /// </summary>
        protected const int ANALOG_MAX_CHANNELS = 2;
        #endregion Private Fields

        #region Private Constructors

        /// <summary>
        /// Private so that code outside the class obtains the object through Instance.
        /// </summary>
        private SocketUtility()
        {
        }

        #endregion Private Constructors

        #region Public Properties

        public static SocketUtility Instance
        {
            // The ?? assignment builds the object on first access and returns that same object on
            // later reads.
            get { return instance ?? (instance = new SocketUtility()); }
        }

        #endregion Public Properties

        #region Private Methods

        /// <summary>
        /// Merges per-channel samples, status and timing settings into one DeviceRecord with one
        /// ChannelRecord per sample, kept in sample order. Record-level timestamp, location and
        /// sample time come from the first sample, which in both builders is particle channel 1
        /// when any particle channels exist.
        /// </summary>
        private IDeviceRecord ProcessSample(IEnumerable<ISample> samples, DeviceStatus status, Dictionary<string, int> instrumentSettings)
        {
            // No samples means no record: callers receive null rather than an empty record.
            if (samples == null || !samples.Any()) 
            {
                return null;
            }

            // FirstOrDefault on a dictionary returns a default pair for an absent key, so a
            // missing timing value becomes 0. For example, a v200 sample with neither preset nor
            // certification gives an empty dictionary, and all four settings end up 0.
            var iSettings = new DeviceSettings
            {
                SampleTime = (uint)instrumentSettings.FirstOrDefault(dc => dc.Key.Equals("Sample Time")).Value,
                SampleCycles = (uint)instrumentSettings.FirstOrDefault(dc => dc.Key.Equals("Sample Cycle")).Value,
                InitialDelay = (uint)instrumentSettings.FirstOrDefault(dc => dc.Key.Equals("Sample Delay")).Value,
                HoldTime = (uint)instrumentSettings.FirstOrDefault(dc => dc.Key.Equals("Sample Hold")).Value
            };

            var iSample = new DeviceRecord
            {
                InstrumentStatus = status,
                InstrumentSettings = iSettings
            };

            // Keeps the names of status flags that are set. The result is null when StatusList is
            // null, and the same list object is attached to every channel record below.
            var statusItems = status.StatusList?
                    .Where(sItem => sItem.Value)
                    .Select(sItem => sItem.Key)
                    .ToList();

            foreach (var sample in samples) 
            {
                // Fields are filled from the first sample that sets TimeStamp; after that the
                // HasValue test skips this block for the remaining samples.
                if (!iSample.TimeStamp.HasValue) 
                {
                    iSample.TimeStamp = sample.Timestamp;
                    iSample.Location = sample.Location;
                    iSample.SampleTime = sample.SampleTime;
                }

                // Each lookup expects its key to be present: an absent key yields a default pair
                // whose null Value makes the Data access throw. Enabled parses the text of the
                // stored bool, so True and False round-trip through bool.Parse.
                ChannelSettings channelSettings = new ChannelSettings
                {
                    ChannelType = sample.Channel.Settings.FirstOrDefault(set => set.Key == "Channel Type").Value.Data.ToString(),
                    Label = sample.Channel.Settings.FirstOrDefault(set => set.Key == "Label").Value.Data.ToString(),
                    Enabled = bool.Parse(sample.Channel.Settings.FirstOrDefault(set => set.Key == "Channel Enable").Value.Data.ToString()),
                    Id = sample.ChannelNumber,
                    Name = sample.Channel.Settings.FirstOrDefault(set => set.Key == "Name").Value.Data.ToString(),
                    Units = sample.Channel.Settings.FirstOrDefault(set => set.Key == "Data Unit").Value.Data.ToString(),
                };

                if (sample.ChannelType.ToLowerInvariant().Equals("particle")) 
                {
                    channelSettings.ThresholdLow = Convert.ToDouble(sample.Channel.Settings.FirstOrDefault(set => set.Key == "Channel Alarm Low Threshold").Value.Data.ToString());
                    channelSettings.ThresholdHigh = Convert.ToDouble(sample.Channel.Settings.FirstOrDefault(set => set.Key == "Channel Alarm High Threshold").Value.Data.ToString());
                }

                // Value and AlarmStatus are stored as text via ToString, so their format follows
                // the underlying types.
                ChannelRecord rec = new ChannelRecord
                {
                    Id = sample.ChannelNumber,
                    Label = channelSettings.Label,
                    ChannelType = sample.ChannelType,
                    AlarmStatus = sample.InAlarm.ToString(),
                    Value = sample.Data.ToString(),
                    FaultList = statusItems,
                    Settings = channelSettings
                };

                iSample.Channels.Add(rec);
            }

            return iSample;
        }

        /// <summary>
        /// Classifies a channel by whether its label parses as a decimal in the current culture: a
        /// size label such as 0.5 gives Particle, while Temp gives Analog.
        /// </summary>
        private string GetChannelType(string label) 
        {
            var particleNumeric = decimal.TryParse(label, out _);
            return !particleNumeric ? "Analog" : "Particle";
        }

        /// <summary>
        /// Maps the analog label case-insensitively to a unit, Temp to C and RH to %, and any other
        /// label to an empty string. A null label throws on ToLower.
        /// </summary>
        private string GetAnalogChannelUnits(string label)
        {
            switch (label.ToLower())
            {
                case "temp":
                    return "C";
                case "rh":
                    return "%";
                default:
                    return string.Empty;
            }
        }

        /// <summary>
        /// Entry point for v200 data. The three inputs are built independently from the same raw
        /// sample before ProcessSample combines them.
        /// </summary>
        public IDeviceRecord GetDeviceRecordFromRaw(ApexZDriver.v200.Concretes.SimplifiedSample sample) 
        {
            IList<ISample> _samples = GetSamplesFromRaw(sample);
            DeviceStatus _status = GetDeviceStatusFromRaw(sample);
            Dictionary<string, int> _instrumentSettings = GetInstrumentSettings(sample);

            return ProcessSample(_samples, _status, _instrumentSettings);
        }

        /// <summary>
        /// Each per-channel value and the channel count are read from preset and fall back to
        /// certification when preset is null. The raw per-channel arrays must hold at least
        /// channelMax entries.
        /// </summary>
        private List<ISample> GetSamplesFromRaw(ApexZDriver.v200.Concretes.SimplifiedSample sample) 
        {
            var numParticleChannels = sample.preset?.channelParam.channelMax ?? sample.certification.channelParam.channelMax;
            var location = sample.location.locationNumber;
            var sampleTime = sample.preset?.sampleParam.sampleTime ?? sample.certification.sampleParam.sampleTime;
            List<ISample> samples = new List<ISample>();
            var ts = sample.timestamp;
            // The timestamp is converted to local time once and then stored on every sample of
            // this reading.
            DateTime newTime = ts.ToLocalTime();
            for (int i = 0; i < numParticleChannels; i++) 
            {
                // Names are numbered from 1 and padded to three digits, so i = 0 gives Particle
                // Channel 001 and i = 11 gives Particle Channel 012. These keys are the ones
                // ProcessSample looks up.
                var metadata = new Dictionary<string, ISetting>
                {
                    { "Label", new SocketSetting() { Name = "Label", Data = sample.channelLabels[i] } },
                    { "Name", new SocketSetting() { Name = "Name", Data = "Particle Channel " + (i + 1).ToString(CultureInfo.InvariantCulture).PadLeft(3, '0') } },
                    { "Data Unit", new SocketSetting() { Name = "Data Unit", Data = "#" } },
                    { "Channel Type", new SocketSetting() { Name = "Channel Type", Data = "Particle" } },
                    { "Channel Enable", new SocketSetting() { Name = "Channel Enable", Data = sample.preset?.channelParam.channelEnable[i] ?? sample.certification.channelParam.channelEnable[i] } },
                    { "Channel Alarm High Enable", new SocketSetting() { Name = "Channel Alarm High Enable", Data = sample.preset?.alarmParam.alarmHighEnable[i] ?? sample.certification.alarmParam.alarmHighEnable[i] } },
                    { "Channel Alarm High Threshold", new SocketSetting() { Name = "Channel Alarm High Threshold", Data = sample.preset?.alarmParam.alarmHighThreshold[i] ?? sample.certification.alarmParam.alarmHighThreshold[i] } },

                    { "Channel Alarm Low Enable", new SocketSetting() { Name = "Channel Alarm Low Enable", Data = sample.preset?.alarmParam.alarmLowEnable[i] ?? sample.certification.alarmParam.alarmLowEnable[i] } },
                    { "Channel Alarm Low Threshold", new SocketSetting() { Name = "Channel Alarm Low Threshold", Data = sample.preset?.alarmParam.alarmLowThreshold[i] ?? sample.certification.alarmParam.alarmLowThreshold[i] } },

                    { "Channel Warning High Enable", new SocketSetting() { Name = "Channel Warning High Enable", Data = sample.preset?.alarmParam.warningHighEnable[i] ?? sample.certification.alarmParam.warningHighEnable[i] } },
                    { "Channel Warning High Threshold", new SocketSetting() { Name = "Channel Warning High Threshold", Data = sample.preset?.alarmParam.warningHighThreshold[i] ?? sample.certification.alarmParam.warningHighThreshold[i] } },

                    { "Channel Warning Low Enable", new SocketSetting() { Name = "Channel Warning Low Enable", Data = sample.preset?.alarmParam.warningLowEnable[i] ?? sample.certification.alarmParam.warningLowEnable[i] } },
                    { "Channel Warning Low Threshold", new SocketSetting() { Name = "Channel Warning Low Threshold", Data = sample.preset?.alarmParam.warningLowThreshold[i] ?? sample.certification.alarmParam.warningLowThreshold[i] } },
                };

                IChannel channel = new Channel
                {
                    Settings = metadata,
                };

                // SampleTime is set only on particle samples; the analog samples below leave it
                // unset.
                ISample rec = new Sample
                {
                    
                    ChannelNumber = i + 1,
                    Data = sample.channelData[i],
                    ChannelType = GetChannelType(sample.channelLabels[i]),
                    Location = location,
                    Timestamp = newTime,
                    Channel = channel,
                    SampleTime = (uint)sampleTime
                };

                samples.Add(rec);
            }

            // Analog channels are numbered after the particle channels by slot, not by how many
            // were added. With 6 particle channels, slot 0 becomes channel 7 and slot 1 becomes
            // channel 8, so if only slot 1 is valid the numbering jumps from 6 to 8.
            for (int i = 0; i < ANALOG_MAX_CHANNELS; i++) 
            {
                // A slot is added only when it is flagged valid and holds a value; otherwise it is
                // skipped with no placeholder.
                if (sample.validAnalogs[i]) 
                {
                    if (sample.analogData[i].HasValue) 
                    {
                        // Analog metadata has no alarm or warning keys. Channel Enable is always
                        // true here because the slot has already passed the validity test.
                        var metadata = new Dictionary<string, ISetting>
                        {
                            { "Label", new SocketSetting() { Name = "Label", Data = sample.analogLabels[i] } },
                            { "Name", new SocketSetting() { Name = "Name", Data = "Analog Channel " + (numParticleChannels + i + 1).ToString(CultureInfo.InvariantCulture).PadLeft(3, '0') } },
                            { "Data Unit", new SocketSetting() { Name = "Data Unit", Data = GetAnalogChannelUnits(sample.analogLabels[i]) } },
                            { "Channel Enable", new SocketSetting() { Name = "Channel Enable", Data = sample.validAnalogs[i] } },
                            { "Channel Type", new SocketSetting() { Name = "Channel Type", Data = "Analog" } },
                        };

                        IChannel channel = new Channel
                        {
                            Settings = metadata,
                        };

                        ISample rec = new Sample
                        {
                            
                            ChannelNumber = numParticleChannels + i + 1,
                            Data = sample.analogData[i],
                            ChannelType = GetChannelType(sample.analogLabels[i]),
                            Location = location,
                            Timestamp = newTime,
                            Channel = channel,
                        };

                        samples.Add(rec);
                    }
                }
            }

            return samples;
        }

        /// <summary>
        /// Takes the whole set of timing values from preset if present, else from certification,
        /// else returns an empty dictionary. The keys must match the strings ProcessSample searches
        /// for.
        /// </summary>
        private Dictionary<string, int> GetInstrumentSettings(ApexZDriver.v200.Concretes.SimplifiedSample sample)
        {
            Dictionary<string, int> instrumentSettings = new Dictionary<string, int>();

            if (sample.preset != null)
            {
                instrumentSettings.Add("Sample Time", sample.preset.sampleParam.sampleTime);
                instrumentSettings.Add("Sample Cycle", sample.preset.sampleParam.sampleCycles);
                instrumentSettings.Add("Sample Delay", sample.preset.sampleParam.sampleDelay);
                instrumentSettings.Add("Sample Hold", sample.preset.sampleParam.sampleHold);
            }
            else if (sample.certification != null)
            {
                instrumentSettings.Add("Sample Time", sample.certification.sampleParam.sampleTime);
                instrumentSettings.Add("Sample Cycle", sample.certification.sampleParam.sampleCycles);
                instrumentSettings.Add("Sample Delay", sample.certification.sampleParam.sampleDelay);
                instrumentSettings.Add("Sample Hold", sample.certification.sampleParam.sampleHold);
            }

            return instrumentSettings;
        }

        /// <summary>
        /// Entry point for v101 data, which carries a single recipe instead of preset and
        /// certification.
        /// </summary>
        public IDeviceRecord GetDeviceRecordFromRaw(ApexZDriver.v101.Concretes.SimplifiedSample sample)
        {
            IList<ISample> _samples = GetSamplesFromRaw(sample);
            DeviceStatus _status = GetDeviceStatusFromRaw(sample);
            Dictionary<string, int> _instrumentSettings = GetInstrumentSettings(sample);

            return ProcessSample(_samples, _status, _instrumentSettings);
        }

        /// <summary>
        /// Same layout as the v200 builder, but every setting comes from recipe with no fallback,
        /// and the channel count comes from recipe.particleParam.channelMax.
        /// </summary>
        private List<ISample> GetSamplesFromRaw(ApexZDriver.v101.Concretes.SimplifiedSample sample)
        {
            var numParticleChannels = sample.recipe.particleParam.channelMax;
            var location = sample.location.locationNumber;
            var sampleTime = sample.recipe.sampleParam.sampleTime;
            List<ISample> samples = new List<ISample>();
            var ts = sample.timestamp;
            // The timestamp round-trips through its string form and DateTime.Parse in the current
            // culture. Unlike the v200 path, it is not converted to local time.
            DateTime apextime = DateTime.Parse(ts.ToString());
            for (int i = 0; i < numParticleChannels; i++)
            {
                var metadata = new Dictionary<string, ISetting>
                {
                    { "Label", new SocketSetting() { Name = "Label", Data = sample.channelLabels[i] } },
                    { "Name", new SocketSetting() { Name = "Name", Data = "Particle Channel " + (i + 1).ToString(CultureInfo.InvariantCulture).PadLeft(3, '0') } },
                    { "Data Unit", new SocketSetting() { Name = "Data Unit", Data = "#" } },
                    { "Channel Type", new SocketSetting() { Name = "Channel Type", Data = "Particle" } },
                    { "Channel Enable", new SocketSetting() { Name = "Channel Enable", Data = sample.recipe.particleParam.channelEnable[i] } },
                    { "Channel Alarm High Enable", new SocketSetting() { Name = "Channel Alarm High Enable", Data = sample.recipe.particleParam.alarmHighEnable[i] } },
                    { "Channel Alarm High Threshold", new SocketSetting() { Name = "Channel Alarm High Threshold", Data = sample.recipe.particleParam.alarmHighThreshold[i] } },

                    { "Channel Alarm Low Enable", new SocketSetting() { Name = "Channel Alarm Low Enable", Data = sample.recipe.particleParam.alarmLowEnable[i] } },
                    { "Channel Alarm Low Threshold", new SocketSetting() { Name = "Channel Alarm Low Threshold", Data = sample.recipe.particleParam.alarmLowThreshold[i] } },

                    { "Channel Warning High Enable", new SocketSetting() { Name = "Channel Warning High Enable", Data = sample.recipe.particleParam.warningHighEnable[i] } },
                    { "Channel Warning High Threshold", new SocketSetting() { Name = "Channel Warning High Threshold", Data = sample.recipe.particleParam.warningHighThreshold[i] } },

                    { "Channel Warning Low Enable", new SocketSetting() { Name = "Channel Warning Low Enable", Data = sample.recipe.particleParam.warningLowEnable[i] } },
                    { "Channel Warning Low Threshold", new SocketSetting() { Name = "Channel Warning Low Threshold", Data = sample.recipe.particleParam.warningLowThreshold[i] } },
                };

                IChannel channel = new Channel
                {
                    Settings = metadata,
                };

                ISample rec = new Sample
                {
                    ChannelNumber = i + 1,
                    Data = sample.channelData[i],
                    ChannelType = GetChannelType(sample.channelLabels[i]),
                    Location = location,
                    Timestamp = apextime,
                    Channel = channel,
                    SampleTime = (uint)sampleTime
                };

                samples.Add(rec);
            }

            // Same analog numbering and skip rules as the v200 builder: slots follow the particle
            // channels, and an invalid or empty slot leaves a gap.
            for (int i = 0; i < ANALOG_MAX_CHANNELS; i++)
            {
                if (sample.validAnalogs[i])
                {
                    if (sample.analogData[i].HasValue)
                    {
                        var metadata = new Dictionary<string, ISetting>
                        {
                            { "Label", new SocketSetting() { Name = "Label", Data = sample.analogLabels[i] } },
                            { "Name", new SocketSetting() { Name = "Name", Data = "Analog Channel " + (numParticleChannels + i + 1).ToString(CultureInfo.InvariantCulture).PadLeft(3, '0') } },
                            { "Data Unit", new SocketSetting() { Name = "Data Unit", Data = GetAnalogChannelUnits(sample.analogLabels[i]) } },
                            { "Channel Enable", new SocketSetting() { Name = "Channel Enable", Data = sample.validAnalogs[i] } },
                            { "Channel Type", new SocketSetting() { Name = "Channel Type", Data = "Analog" } },
                        };

                        IChannel channel = new Channel
                        {
                            Settings = metadata,
                        };

                        ISample rec = new Sample
                        {
                            ChannelNumber = numParticleChannels + i + 1,
                            Data = sample.analogData[i],
                            ChannelType = GetChannelType(sample.analogLabels[i]),
                            Location = location,
                            Timestamp = apextime,
                            Channel = channel
                        };

                        samples.Add(rec);
                    }
                }
            }

            return samples;
        }

        /// <summary>
        /// Fills all four keys from recipe unconditionally, so none is missing when ProcessSample
        /// looks them up.
        /// </summary>
        private Dictionary<string, int> GetInstrumentSettings(ApexZDriver.v101.Concretes.SimplifiedSample sample)
        {
            Dictionary<string, int> instrumentSettings = new Dictionary<string, int>();

            instrumentSettings.Add("Sample Time", sample.recipe.sampleParam.sampleTime);
            instrumentSettings.Add("Sample Cycle", sample.recipe.sampleParam.sampleCycles);
            instrumentSettings.Add("Sample Delay", sample.recipe.sampleParam.sampleDelay);
            instrumentSettings.Add("Sample Hold", sample.recipe.sampleParam.sampleHold);

            return instrumentSettings;
        }
        #endregion Private Methods
    }
}
