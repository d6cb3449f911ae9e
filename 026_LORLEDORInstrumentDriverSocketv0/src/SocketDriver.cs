/*
 * Adapts a socket connection to the instrument driver interface so callers can read settings,
 * build particle channels, send commands and set the instrument clock. LoadDriver must run first:
 * it stores the connection, builds SettingMap from the initialization setting names and forwards
 * the connection's sample and status events. Initialize then applies default settings, reads every
 * initialization setting into the shared SettingMap objects, switches portable units to remote
 * control and builds Channels from the channel array settings. Reads ask the connection for
 * properties by name and write the replies into the Data of the same setting objects the map
 * holds, so later reads, IsPortable and the status comparison all see the latest values.
 */
using LORLEDOR.Communication.Socket;
using LORLEDOR.Core;
using LORLEDOR.DataStructures;
using LORLEDOR.Instrument.Driver.Socket_v001;
using Newtonsoft.Json;
using System;
using System.Collections.Generic;
using System.Globalization;
using System.Linq;
using System.Net.NetworkInformation;
using System.Threading;

namespace LORLEDOR.Instrument.Driver.Socket_v001.Concretes
{
    /// <summary>
    /// Most members dereference connection and SettingMap directly, so they need LoadDriver to have
    /// succeeded first.
    /// </summary>
    public class SocketDriver : IApexZDriver
    {
        #region Properties and Fields

        /// <summary>
        /// Assigned in LoadDriver by casting the supplied connection; only SocketWrite and
        /// GetDriverCompatibility check it for null.
        /// </summary>
        public ISocketConnection connection;

        #region Overridable Properties

        /// <summary>
        /// Supplies the names that LoadDriver turns into SettingMap entries and that Initialize
        /// reads in one request; an override must still include every channel setting name, because
        /// channel reads only find names present in the map.
        /// </summary>
        protected virtual string[] initializationSettings
        {
            get { return initSettings; }
        }

        /// <summary>
        /// Milliseconds added to the local time in UpdateClock when the ping fails and no measured
        /// round trip is available.
        /// </summary>
        protected virtual int ClockCommandDelay { get { return 250; } }
        /// <summary>
        /// Tolerance in seconds between the requested time and the clock read back.
        /// </summary>
        protected virtual int DefaultClockWindow { get { return 5; } }
        /// <summary>
        /// Upper bound on set-and-check attempts in UpdateClock.
        /// </summary>
        protected virtual int SetClockRetryNumber { get { return 10; } }

        /// <summary>
        /// Each pair holds a product-name fragment as Key and a model-name fragment as Value;
        /// IsPortable tests them as substrings of the trimmed, upper-cased names.
        /// </summary>
        protected virtual IEnumerable<KeyValuePair<string, string>> PortableProductModels { get { return portableDevices; } }

        #endregion

        #endregion

        #region Events

        public event NewSampleEvent OnNewSample;
        public event NewStatusChangedEvent OnStatusChanged;

        #endregion

        #region Implemented Methods

        /// <summary>
        /// Returns the instrument to local control and then detaches. Each step has its own try
        /// block, so a failed mode command still lets the unsubscribe run.
        /// </summary>
        public void Dispose()
        {
            try
            {
                SetRemoteMode(false);
            }
            catch (Exception) { }

            try
            {
                Unsubscribe();
            }
            catch (Exception) { }
        }

        /// <summary>
        /// Removes the event relays and ends the connection; any exception, including one from a
        /// null connection, is swallowed.
        /// </summary>
        public void Unsubscribe()
        {
            try
            {
                connection.OnNewSample -= NewSampleRecieved;
                connection.OnStatusChanged -= StatusChangedRecieved;
                connection.TerminateConnection();
            }
            catch (Exception) { }
        }

        #endregion

        #region IDriver Implemented Properties and Methods

        /// <summary>
        /// Null until InitializeChannels runs; each run replaces the whole list.
        /// </summary>
        public IList<IChannel> Channels { get; private set; }
        /// <summary>
        /// Copied only when the connection carries a ConnectionStructure; otherwise it stays
        /// Guid.Empty.
        /// </summary>
        public Guid ConnectionId { get; private set; }

        public IDictionary<string, ISetting> Settings { get; private set; }

        public virtual ISocketSettingMap SettingMap { get; set; }

        /// <summary>
        /// Returns the Value of the first map entry whose key matches exactly (case-sensitive); an
        /// unknown name yields the default pair, whose Value is null.
        /// </summary>
        public ISetting GetSetting(string name)
        {
            return SettingMap.AvailableSettings.FirstOrDefault(s => s.Key.Equals(name)).Value;
        }
        /// <summary>
        /// Uses the Data already cached in SettingMap and does not query the device, so it only
        /// gives a real answer after Initialize has read both names. The product and model checks
        /// may match different pairs. For example, "  apc 1000 " becomes "APC 1000", which contains
        /// "APC", and "ApexZ3" becomes "APEXZ3"; both match, so the result is true.
        /// </summary>
        protected virtual bool IsPortable()
        {
            bool ret = false;

            ISocketSetting productNameSetting = SettingMap.GetSetting("Product Name");
            ISocketSetting modelNameSetting = SettingMap.GetSetting("Model Name");
            // Settings missing from the map mean not portable.
            if (productNameSetting == null || modelNameSetting == null) return ret;

            string productName = productNameSetting.Data as string;
            string modelName = modelNameSetting.Data as string;

            // Data that is null or not a string, such as a setting never read, also means not
            // portable.
            if (productName == null || modelName == null) return ret;

            var productCheck = PortableProductModels.Any(pm => productName.Trim().ToUpper().Contains(pm.Key));
            var modelCheck = PortableProductModels.Any(pm => modelName.Trim().ToUpper().Contains(pm.Value));

            if (productCheck && modelCheck) ret = true;
            return ret;
        }

        /// <summary>
        /// Passes straight to the connection; by default it asks for page 1 with 1000 records and
        /// no date or location filter.
        /// </summary>
        public List<IDeviceRecord> GetHistoricData(int page = 1, int pageSize = 1000, DateTime? startDateTime = null, DateTime? endDateTime = null, List<int> locations = null, bool enableJsonExceptions = false)
        {
            return connection.GetHistoricRecords(page, pageSize, startDateTime, endDateTime, locations, enableJsonExceptions);
        }
        public int GetHistoricDataCount(DateTime? startDateTime = null, DateTime? endDateTime = null, List<int> locations = null, bool enableJsonExceptions = false)
        {
            return connection.GetHistoricRecordCount(startDateTime, endDateTime, locations, enableJsonExceptions);
        }
        public Dictionary<string, object> GetDataBufferStats(bool enableJsonExceptions = false)
        {
            return connection.GetDataBufferStats(enableJsonExceptions);
        }

        public IList<ISample> GetSamples(Type retryExcludedException = null)
        {
            throw new NotImplementedException();
        }

        /// <summary>
        /// Default location 1 goes to SetDefaultSettings; SetLocation has to be called before
        /// Initialize for another value to take effect.
        /// </summary>
        int location = 1;
        public void SetLocation(int value)
        {
            this.location = value;
        }

        /// <summary>
        /// With no timing overrides, Initialize writes nothing back to the instrument.
        /// </summary>
        public bool Initialize(bool portableMode = false, Type retryExcludedException = null)
        {
            return Initialize(null, null, null, portableMode, retryExcludedException);
        }
        public virtual bool Initialize(TimeSpan? initialDelay, TimeSpan? holdTime, TimeSpan? sampleTime, bool portableMode = false, Type retryExcludedException = null)
        {
            // Defaults are applied before the reads, so the values cached below reflect the
            // instrument after that reset.
            SetDefaultSettings(location);

            // One GetProperties request fills Data for every initialization setting in the map;
            // IsPortable depends on this read.
            SocketRead(initializationSettings, retryExcludedException);
            if (IsPortable() && !portableMode)
                SetRemoteMode(true);

            // Channel settings are requested again in a separate call, so channels reflect the
            // instrument after any mode change.
            InitializeChannels();

            // update settings
            var writes = new Dictionary<string, string>();
            // Durations are truncated to whole seconds and sent as text, so 90.7 s is written as
            // "90". Each write is separate, its result is not checked, and the method returns true
            // whatever the writes report.
            if (initialDelay.HasValue)
                writes.Add("Initial Delay", ((int)initialDelay.Value.TotalSeconds).ToString());
            if (holdTime.HasValue)
                writes.Add("Hold Time", ((int)holdTime.Value.TotalSeconds).ToString());
            if (sampleTime.HasValue)
                writes.Add("Sample Time", ((int)sampleTime.Value.TotalSeconds).ToString());
            foreach (var ws in writes)
            {
                SocketWrite(ws.Key, ws.Value);
            }

            return true;
        }

        public void InitializeChannels()
        {
            var channelSets = GetChannelSettings();
            BuildChannels(channelSets);
        }

        /// <summary>
        /// Precondition: each named value must be present and of the exact cast type, and each list
        /// must hold at least Channel Max entries. A missing Channel Max unboxes null and throws,
        /// and a short list throws on indexing. Channel i takes the i-th element of every list.
        /// </summary>
        protected virtual void BuildChannels(Dictionary<string, object> settings)
        {
            List<Channel> channels = new List<Channel>();

            int channelMax = (int)settings.FirstOrDefault(set => set.Key.Equals("Channel Max")).Value;
            var channelLabels = (IList<string>)settings.FirstOrDefault(set => set.Key.Equals("Channel Labels")).Value;
            var channelEnables = (IList<bool>)settings.FirstOrDefault(set => set.Key.Equals("Channel Enables")).Value;
            var channelThresholds = (IList<int>)settings.FirstOrDefault(set => set.Key.Equals("Channel Thresholds")).Value;
            var channelAlarmHighEnables = (IList<bool>)settings.FirstOrDefault(set => set.Key.Equals("Channel Alarm High Enables")).Value;
            var channelAlarmHighThreshold = (IList<double>)settings.FirstOrDefault(set => set.Key.Equals("Channel Alarm High Thresholds")).Value;
            var channelAlarmLowEnables = (IList<bool>)settings.FirstOrDefault(set => set.Key.Equals("Channel Alarm Low Enables")).Value;
            var channelAlarmLowThreshold = (IList<double>)settings.FirstOrDefault(set => set.Key.Equals("Channel Alarm Low Thresholds")).Value;
            var channelWarningHighEnables = (IList<bool>)settings.FirstOrDefault(set => set.Key.Equals("Channel Warning High Enables")).Value;
            var channelWarningHighThreshold = (IList<double>)settings.FirstOrDefault(set => set.Key.Equals("Channel Warning High Thresholds")).Value;
            var channelWarningLowEnables = (IList<bool>)settings.FirstOrDefault(set => set.Key.Equals("Channel Warning Low Enables")).Value;
            var channelWarningLowThreshold = (IList<double>)settings.FirstOrDefault(set => set.Key.Equals("Channel Warning Low Thresholds")).Value;

            for (int i = 0; i < channelMax; i++)
            {
                // Identifiers are 1-based and zero-padded to three digits, so i = 0 gives
                // "Particle Channel 001" and i = 11 gives "Particle Channel 012"; PadLeft never
                // truncates, so a 1000th channel would read "1000".
                string channelName = "Particle Channel " + (i + 1).ToString(CultureInfo.InvariantCulture).PadLeft(3, '0');
                // Dictionary keys are the short setting names, while each setting's Name carries
                // the channel prefix; the unit is always "#".
                var channel = new Channel
                {
                    Identifier = i + 1,
                    ChannelType = "Particle",
                    ChannelName = channelName,
                    Settings = new Dictionary<string, ISetting>
                    {
                        { "Data Type", new SocketSetting { Name = channelName + " Data Type", Data =  channelLabels[i] } },
                        { "Data Unit", new SocketSetting { Name = channelName + " Data Unit", Data =  "#" } },
                        { "Channel Enable", new SocketSetting { Name = channelName + " Channel Enable", Data =  channelEnables[i] } },
                        { "Channel Threshold", new SocketSetting { Name = channelName + " Channel Threshold", Data =  channelThresholds[i] } },

                        { "Warning Low Enable", new SocketSetting { Name = channelName + " Warning Low Enable", Data =  channelWarningLowEnables[i] } },
                        { "Warning High Enable", new SocketSetting { Name = channelName + " Warning High Enable", Data =  channelWarningHighEnables[i] } },
                        { "Alarm Low Enable", new SocketSetting { Name = channelName + " Alarm Low Enable", Data =  channelAlarmLowEnables[i] } },
                        { "Alarm High Enable", new SocketSetting { Name = channelName + " Alarm High Enable", Data =  channelAlarmHighEnables[i] } },
                        { "Warning Low Threshold", new SocketSetting { Name = channelName + " Warning Low Threshold", Data =  channelWarningLowThreshold[i] } },
                        { "Warning High Threshold", new SocketSetting { Name = channelName + " Warning High Threshold", Data =  channelWarningHighThreshold[i] } },
                        { "Alarm Low Threshold", new SocketSetting { Name = channelName + " Alarm Low Threshold", Data =  channelAlarmLowThreshold[i] } },
                        { "Alarm High Threshold", new SocketSetting { Name = channelName + " Alarm High Threshold", Data =  channelAlarmHighThreshold[i] } }
                    }
                };
                channels.Add(channel);
            }

            // Replaces the whole channel list rather than merging into it.
            this.Channels = channels.ToList<IChannel>();
        }

        /// <summary>
        /// Reads the channel setting names through the map (names the map lacks are dropped) and
        /// flattens the result to name → raw Data for BuildChannels.
        /// </summary>
        protected virtual Dictionary<string, object> GetChannelSettings()
        {
            return SocketRead(channelSettings).ToDictionary(cs => cs.Key, cs => cs.Value.Data);
        }

        /// <summary>
        /// SettingMap is rebuilt before the type check, so a wrong connection type still replaces
        /// the map before the exception is thrown. Events are wired only when a ConnectionStructure
        /// exists, so without one no samples or status changes are relayed.
        /// </summary>
        public void LoadDriver(Communication.ICommunicationConnection connection, int slaveAddress)
        {
            this.connection = connection as ISocketConnection;
            SettingMap = new SocketSettingMap(initializationSettings);
            if (this.connection == null)
                throw new Exception("Error: The connection provided to the LoadDriver method was the incorrect type for this driver type.");

            if (this.connection.ConnectionStructure != null)
            {
                ConnectionId = this.connection.ConnectionStructure.Id;
                this.connection.OnNewSample += NewSampleRecieved;
                this.connection.OnStatusChanged += StatusChangedRecieved;
            }
        }
        /// <summary>
        /// Forwards each record from the connection unchanged, and only when a handler is attached.
        /// </summary>
        private void NewSampleRecieved(IDeviceRecord record)
        {
            if (OnNewSample != null)
            {
                OnNewSample(record);
            }
        }

        /// <summary>
        /// Raises OnStatusChanged only when the status differs from the last one stored under "Raw
        /// Status" in SettingMap; the first status is always raised and stored. originalStatus is
        /// the same dictionary as status, so handlers receive it with the removed keys already
        /// gone.
        /// </summary>
        private void StatusChangedRecieved(Dictionary<string, object> status)
        {
            if (OnStatusChanged != null)
            {
                try
                {
                    var originalStatus = status;
                    // Removing these keys in place means statuses that differ only in them
                    // serialize the same and are not reported again.
                    status.Remove("time");
                    status.Remove("LinuxStatus");

                    var rawSetting = SettingMap.AvailableSettings.FirstOrDefault(set => set.Key.Equals("Raw Status"));
                    // The default pair means no status has been stored yet.
                    if (!rawSetting.Equals(new KeyValuePair<string, ISocketSetting>()))
                    {
                        string statusJson = JsonConvert.SerializeObject(status);
                        // The comparison is between JSON strings, which follow the dictionary's
                        // enumeration order, so the same entries in a different order count as a
                        // change.
                        string lastStatusJson = JsonConvert.SerializeObject((rawSetting.Value.Data as Dictionary<string, object>));

                        if (!lastStatusJson.Equals(statusJson))
                        {
                            OnStatusChanged(originalStatus);
                            // Replaces the stored entry by removing the old pair and adding a new
                            // one, so later calls compare against this status.
                            this.SettingMap.AvailableSettings.Remove(rawSetting);
                            this.SettingMap.AvailableSettings.Add(
                                new KeyValuePair<string, ISocketSetting>("Raw Status",
                                    new SocketSetting
                                    {
                                        Name = "Raw Status",
                                        Data = status,
                                        DataType = typeof(Dictionary<string, object>)
                                    }));
                        }
                    }
                    else
                    {
                        OnStatusChanged(originalStatus);
                        this.SettingMap.AvailableSettings.Add(
                            new KeyValuePair<string, ISocketSetting>("Raw Status",
                                new SocketSetting
                                {
                                    Name = "Raw Status",
                                    Data = status,
                                    DataType = typeof(Dictionary<string, object>)
                                }));
                    }
                }
                catch (Exception) { }
            }
        }

        /// <summary>
        /// Returns No without a connection. Otherwise the fixed version string "1.0.0" always
        /// parses, so the result is YesPreferred.
        /// </summary>
        public CompatibilityMatch GetDriverCompatibility(Type retryExcludedException = null)
        {
            var results = CompatibilityMatch.No;
            if (connection == null) return results;

            try
            {
                string LORLEDORVersion = "1.0.0";
                if (ParseVersion(LORLEDORVersion))
                    results = CompatibilityMatch.YesPreferred;
            }
            catch (Exception) { }

            return results;
        }
        /// <summary>
        /// Accepts exactly three dot-separated groups that each parse as int: "1.0.0" passes, while
        /// "1.0" and "1.x.0" fail.
        /// </summary>
        private bool ParseVersion(string lorledorVersion)
        {
            string[] versionGroups = lorledorVersion.Split('.');
            if (versionGroups.Length != 3) return false;
            foreach (string group in versionGroups)
            {
                int resultValue;
                if (!int.TryParse(group, out resultValue)) return false;
            }
            return true;
        }

        /// <summary>
        /// Returns null when the name is not in SettingMap; otherwise it queries the device for
        /// that one property.
        /// </summary>
        public ISetting Read(string setting, Type retryExcludedException = null)
        {
            return SocketRead(setting, retryExcludedException);
        }
        public ISetting Read(ISetting setting, Type retryExcludedException = null)
        {
            throw new NotImplementedException();
        }

        protected virtual ISocketSetting SocketRead(string socketSetting, Type retryExcludedException = null)
        {
            var setting = SettingMap.GetSetting(socketSetting);
            if (setting == null) return null;
            return SocketRead(setting, retryExcludedException);
        }
        /// <summary>
        /// Overwrites Data on the setting object held by the map; if the reply lacks the name,
        /// FirstOrDefault gives null and Data becomes null.
        /// </summary>
        protected virtual ISocketSetting SocketRead(ISocketSetting socketSetting, Type retryExcludedException = null)
        {
            // get the value of the request
            List<string> settings = new List<string> { socketSetting.Name };
            var readResults = connection.GetProperties(settings);
            socketSetting.Data = readResults.FirstOrDefault(rs => rs.Key == socketSetting.Name).Value;
            return socketSetting;
        }

        /// <summary>
        /// The join keeps only names known to SettingMap, silently dropping the rest; a name passed
        /// twice yields the same setting twice, which makes the final ToDictionary throw on the
        /// duplicate key.
        /// </summary>
        public IDictionary<string, ISetting> Read(IEnumerable<string> settings, Type retryExcludedException = null)
        {
            var setts = from rs in this.SettingMap.AvailableSettings
                        join s in settings on rs.Key equals s
                        select rs.Value;

            return Read(setts, retryExcludedException);
        }
        /// <summary>
        /// Non-socket settings are filtered out, so they are missing from the result instead of
        /// causing an error.
        /// </summary>
        public virtual IDictionary<string, ISetting> Read(IEnumerable<ISetting> settings, Type retryExcludedException = null)
        {
            var typedSettings = from s in settings
                                where s is ISocketSetting
                                select s as ISocketSetting;

            if (typedSettings == null) return null;

            return SocketRead(typedSettings, retryExcludedException).ToDictionary(ms => ms.Key, ms => ms.Value as ISetting);
        }
        protected virtual IDictionary<string, ISocketSetting> SocketRead(IEnumerable<string> settings, Type retryExcludedException = null)
        {
            var setts = from rs in this.SettingMap.AvailableSettings
                        join s in settings on rs.Key equals s
                        select rs.Value;

            return SocketRead(setts, retryExcludedException);
        }
        /// <summary>
        /// Sends all names in one request. Unlike the single-setting read, a setting absent from
        /// the reply keeps its previous Data. The result is keyed by each setting's Name.
        /// </summary>
        protected virtual IDictionary<string, ISocketSetting> SocketRead(IEnumerable<ISocketSetting> socketSettings, Type retryExcludedException = null)
        {
            // get the value of the request
            var readResults = connection.GetProperties(socketSettings.Select(st => st.Name).ToArray());

            foreach (var socketSetting in socketSettings)
            {
                var results = readResults.FirstOrDefault(rs => rs.Key.Equals(socketSetting.Name));
                // The default pair marks a name the reply did not contain.
                if (!results.Equals(new KeyValuePair<string, object>()))
                {
                    socketSetting.Data = results.Value;
                }
            }

            return socketSettings.ToDictionary(cs => cs.Name, cs => cs);
        }

        public DateTimeOffset? SetClock(DateTimeOffset time, Type retryExcludedException = null)
        {
            return SetClock(time, DefaultClockWindow, retryExcludedException);
        }
        /// <summary>
        /// Converts the requested time to the local offset, sends it with seven fractional digits
        /// and the offset, and then reads "Clock" back. The read-back must be a DateTimeOffset.
        /// With a 5 s window, a read-back 6.2 s away from the request throws, and the catch turns
        /// that and every other failure into null.
        /// </summary>
        public DateTimeOffset? SetClock(DateTimeOffset time, int driftWindowInSeconds, Type retryExcludedException = null)
        {
            var date = time.ToOffset(DateTimeOffset.Now.Offset);
            try
            {
                connection.SendCommand(SocketMessageCommand.SetRealTimeClock.ToString(), date.ToString(@"yyyy-MM-ddTHH\:mm\:ss.fffffffzzz"));
                var setting = Read("Clock");
                if (setting == null || setting.Data == null) return null;
                if (Math.Abs((((DateTimeOffset)setting.Data) - time).TotalSeconds) > driftWindowInSeconds) throw new Exception("Error: Could not set the clock.");
                return (DateTimeOffset)setting.Data;
            }
            catch (Exception) { return null; }
        }

        /// <summary>
        /// The settings argument is not used. An unknown command name returns false without sending
        /// anything; Enum.TryParse is case-sensitive here and also accepts numeric strings.
        /// </summary>
        public bool ProcessCommand(string command, IEnumerable<KeyValuePair<string, string>> settings, Type retryExcludedException = null)
        {
            SocketMessageCommand command_parsed;
            return Enum.TryParse(command, out command_parsed) && connection.SendCommand(command_parsed.ToString());
        }

        public bool ProcessCommand(string command, string value, Type retryExcludedException = null)
        {
            SocketMessageCommand command_parsed;
            return Enum.TryParse(command, out command_parsed) && connection.SendCommand(command_parsed.ToString(), value);
        }

        /// <summary>
        /// A portable unit not in portable mode is switched to remote first, and each command is
        /// followed by a one-second pause, so the call can block for about two seconds.
        /// </summary>
        public bool Start(bool portableMode = false, Type retryExcludedException = null)
        {
            if (IsPortable() && !portableMode)
            {
                SetRemoteMode(true);
                Thread.Sleep(1000);
            }
            var command =connection.SendCommand(SocketMessageCommand.InstrumentStart.ToString());
            Thread.Sleep(1000);
            return command;
        }
        /// <summary>
        /// Stops first, then, like Start, puts a portable unit not in portable mode back into
        /// remote control.
        /// </summary>
        public bool Stop(bool portableMode = false, Type retryExcludedException = null)
        {
            var command = connection.SendCommand(SocketMessageCommand.InstrumentStop.ToString());
            Thread.Sleep(1000);
            if (IsPortable() && !portableMode)
            {
                SetRemoteMode(true);
                Thread.Sleep(1000);
            }
            return command;
        }

        /// <summary>
        /// true sends the remote-control command and false the local-control command; the result is
        /// whatever SendCommand reports.
        /// </summary>
        public bool SetRemoteMode(bool value)
        {
            return
                value
                ? connection.SendCommand(SocketMessageCommand.EnableRemoteControl.ToString())
                : connection.SendCommand(SocketMessageCommand.EnableLocalControl.ToString());
        }

        /// <summary>
        /// Each attempt sets the clock to local time plus the measured ping round trip, or plus
        /// ClockCommandDelay when the ping fails, and reads the clock back. It retries while the
        /// difference exceeds DefaultClockWindow, up to SetClockRetryNumber attempts. For example,
        /// a 40 ms ping sets now + 40 ms; a read-back 7 s off triggers another attempt. After the
        /// last attempt the final read-back is returned even if still outside the window, and a
        /// failed read returns null at once.
        /// </summary>
        public DateTimeOffset? UpdateClock(Type retryExcludedException = null)
        {
            var retryCount = 0;
            ISetting timeResults;
            DateTime setTime;
            int networkDelay = 0;
            TimeSpan timeDiff;
            do
            {
                retryCount++;
                networkDelay = GetNetworkLatency();
                setTime = networkDelay != -1 ? DateTime.Now.AddMilliseconds(networkDelay) : DateTime.Now.AddMilliseconds(ClockCommandDelay);
                connection.SendCommand(SocketMessageCommand.SetRealTimeClock.ToString(), setTime.ToString(@"yyyy-MM-ddTHH\:mm\:ss.fffffffzzz"));
                timeResults = Read("Clock");
                if (timeResults == null || timeResults.Data == null) return null;
                // Convert.ToDateTime parses the Data text with the current culture.
                var returnTime = Convert.ToDateTime(timeResults.Data.ToString());
                timeDiff = returnTime - setTime;
            }
            while (Math.Abs(timeDiff.TotalSeconds) > DefaultClockWindow && retryCount < SetClockRetryNumber);

            // Parses the last read-back again; the offset comes from the DateTime's Kind, so a
            // local or unspecified time gets the local offset.
            return new DateTimeOffset(Convert.ToDateTime(timeResults.Data.ToString()));
        }
        /// <summary>
        /// Pings the connection address with a one-second timeout; -1 means the ping threw, for
        /// example when there is no ConnectionStructure. A reply that did not succeed gives a
        /// RoundtripTime of 0, which the caller treats as a valid delay.
        /// </summary>
        private int GetNetworkLatency()
        {
            var delay = -1;
            try
            {
                Ping ping = new Ping();
                delay = (int)ping.Send(connection.ConnectionStructure.IPAddress,1000).RoundtripTime;
            }
            catch (Exception)
            {
                // do nothing
            }
            return delay;
        }

        public bool Write(ISetting setting, Type retryExcludedException = null)
        {
            throw new NotImplementedException();
        }

        /// <summary>
        /// Passes the settings to the connection and returns its per-setting success map;
        /// SettingMap is not updated.
        /// </summary>
        public virtual IDictionary<ISetting, bool> Write(IEnumerable<ISetting> settings, Type retryExcludedException = null)
        {
            return connection.SetProperties(settings);
        }

        bool SetDefaultSettings(int location)
        {
            return connection.SetDefaultSetting(location);
        }

        /// <summary>
        /// Returns false without a connection; otherwise it reports the connection's result for one
        /// property written as text.
        /// </summary>
        bool SocketWrite(string propertyName, string value)
        {
            if (connection == null) return false;

            return connection.SetProperty(propertyName, value);
        }

        /// <summary>
        /// Both queue methods pass items to the connection's queue of the matching priority
        /// unchanged.
        /// </summary>
        public void ConnectionHighPriorityEnQueue(IQueueItem queueItem)
        {
            connection.HighPriorityEnQueue(queueItem);
        }
        public void ConnectionLowPriorityEnQueue(IQueueItem queueItem)
        {
            connection.LowPriorityEnQueue(queueItem);
        }

        /// <summary>
        /// These are the only names SettingMap knows, so any name read later must appear here; all
        /// channel setting names are included.
        /// </summary>
        string[] initSettings = new string[] {
                "Clock", "Running State", "Users Enabled", "Calibration Due Date", "Firmware Version", "Flow Rate",
                "Flow Unit", "Hold Time", "Initial Delay", "Location Number", "Model Name", "Product Name", "Sample Cycle",
                "Sample Time", "Serial Number", "Channel Labels", "Channel Thresholds", "Pwd Channel", "Pwd Enable",
                "Pwd Value", "Channel Max", "Channel Enables", "Channel Alarm High Enables", "Channel Alarm High Thresholds",
                "Channel Alarm Low Enables", "Channel Alarm Low Thresholds", "Channel Warning High Enables", "Channel Warning High Thresholds",
                "Channel Warning Low Enables", "Channel Warning Low Thresholds", "Record Count", "Remote Mode"
                };
        /// <summary>
        /// A subset of the initialization names, read again when channels are built.
        /// </summary>
        string[] channelSettings = new string[] {
                    "Channel Labels", "Channel Thresholds", "Pwd Channel", "Pwd Enable",
                    "Pwd Value", "Channel Max", "Channel Enables", "Channel Alarm High Enables", "Channel Alarm High Thresholds",
                    "Channel Alarm Low Enables", "Channel Alarm Low Thresholds", "Channel Warning High Enables", "Channel Warning High Thresholds",
                    "Channel Warning Low Enables", "Channel Warning Low Thresholds"
                };
        /// <summary>
        /// One product and model fragment pair; a unit counts as portable only when both its names
        /// contain a fragment.
        /// </summary>
        private KeyValuePair<string, string>[] portableDevices = new KeyValuePair<string, string>[] {
                    new KeyValuePair<string, string>("APC", "APEXZ3")
                };

        #endregion

    }
}
