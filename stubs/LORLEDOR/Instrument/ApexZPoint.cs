// Stands in for ApexZPoint of the absent LORLEDOR.Instrument.Class library, written from its caller
// (005's DriverRtApexZ): an ApexZ unit served by the driver plug-in that 017's DriverManager found
// for it (026's SocketDriver). The driver's type lives in a plug-in assembly, so it is called late
// bound; its samples and status changes arrive through its OnNewSample and OnStatusChanged events.
using System;
using System.Collections.Generic;
using System.Linq;
using System.Reflection;
using LORLEDOR.Communication;
using LORLEDOR.Core;
using LORLEDOR.DataStructures;

namespace LORLEDOR.Instrument.Class.ApexZPoint
{
    public class ApexZPoint : InstrumentPoint
    {
        private static readonly string[] InformationSettings =
        {
            "Serial Number", "Model Name", "Product Name", "Firmware Version", "Flow Rate", "Flow Unit",
            "Sample Time", "Hold Time", "Initial Delay", "Sample Cycle", "Calibration Due Date", "Location Number",
            "Users Enabled",
        };

        private readonly dynamic driver;

        public ApexZPoint(Guid id, IConnectionPoint connectionPoint, int location, IEnumerable<KeyValuePair<string, string>> settings, object driver)
            : base(id, connectionPoint, location, settings)
        {
            this.driver = driver;
            // The driver resets the unit to its defaults at this location when it initializes.
            this.driver.SetLocation(location);
            Structure.Status = new ApexZDeviceStatus();
            Subscribe("OnNewSample", nameof(DriverSample));
            Subscribe("OnStatusChanged", nameof(DriverStatus));
        }

        public object Driver => driver;

        public ApexZDeviceStatus ApexZDeviceStatus => Structure.Status as ApexZDeviceStatus;

        private void Subscribe(string eventName, string handlerName)
        {
            EventInfo info = ((object)driver).GetType().GetEvent(eventName);
            if (info == null)
            {
                return;
            }
            MethodInfo handler = typeof(ApexZPoint).GetMethod(handlerName, BindingFlags.Instance | BindingFlags.NonPublic);
            info.AddEventHandler(driver, Delegate.CreateDelegate(info.EventHandlerType, this, handler));
        }

        private void DriverSample(IDeviceRecord record)
        {
            if (record == null || !Structure.Status.Running)
            {
                return;
            }
            Structure.Status.Communicating = true;
            Structure.Status.LastContact = DateTimeOffset.Now;
            // The driver's record has only the timing settings; the cache files it by the point's identity.
            record.InstrumentSettings = (DeviceSettings)Structure.Settings;
            record.Type = SampleType.Streaming.ToString();
            RaiseSample(record);
        }

        /// <summary>
        /// The unit's fault flags (group of InstrumentStatus, flag) under the names 005's
        /// DriverRtApexZ looks for.
        /// </summary>
        private static readonly Dictionary<string, string> FaultNames = new Dictionary<string, string>
        {
            { "flowError/all", "All Flow" }, { "flowError/badFlow", "Bad Flow" }, { "flowError/noFlow", "No Flow" },
            { "laserError/all", "Laser All" }, { "laserError/laserCurrent", "Laser Current" }, { "laserError/laserPower", "Laser Power" },
            { "laserError/laserSupply", "Laser Supply" }, { "laserError/laserLife", "Laser Life" },
            { "photoampError/all", "Photoamp All" }, { "photoampError/photoampBackground", "Photoamp Background" },
            { "photoampError/photoampSupply", "Photoamp Supply" }, { "serviceError/calDue", "Calibration Due Date" },
        };

        /// <summary>
        /// A status from the unit: the status list holds the faults that are set (the data
        /// collector counts any flow entry as a flow fault), Sampling follows its running state.
        /// </summary>
        private void DriverStatus(Dictionary<string, object> status)
        {
            var list = new List<KeyValuePair<string, bool>>();
            object value;
            var groups = status != null && status.TryGetValue("InstrumentStatus", out value) ? value as IDictionary<string, object> : null;
            foreach (var group in groups ?? new Dictionary<string, object>())
            {
                foreach (var flag in (group.Value as IDictionary<string, object>) ?? new Dictionary<string, object>())
                {
                    string name;
                    if (FaultNames.TryGetValue(group.Key + "/" + flag.Key, out name) && flag.Value is bool && (bool)flag.Value)
                    {
                        list.Add(new KeyValuePair<string, bool>(name, true));
                    }
                }
            }
            Structure.Status.StatusList = list;
            if (status != null && status.TryGetValue("runningState", out value) && value != null)
            {
                Structure.Status.Sampling = !string.Equals(value.ToString(), "IDLE", StringComparison.OrdinalIgnoreCase);
            }
            Structure.Status.Communicating = true;
            Structure.Status.LastContact = DateTimeOffset.Now;
            RaiseMessage(MessageType.UpdateStatus, Structure);
        }

        /// <summary>
        /// Reads the unit's identity and timing settings.
        /// </summary>
        public override bool Initialize()
        {
            if (!(bool)driver.Initialize(false, null))
            {
                return false;
            }
            IDictionary<string, ISetting> read = driver.Read((IEnumerable<string>)InformationSettings, null);
            Func<string, string> text = name => read != null && read.ContainsKey(name) && read[name]?.Data != null ? read[name].Data.ToString() : null;
            int number;
            DateTime date;
            IDeviceSettings settings = Structure.Settings;
            settings.SerialNumber = text("Serial Number") ?? settings.SerialNumber;
            settings.ModelName = text("Model Name") ?? settings.ModelName;
            settings.ProductName = text("Product Name") ?? settings.ProductName;
            settings.FirmwareVersion = text("Firmware Version") ?? settings.FirmwareVersion;
            settings.FlowRate = text("Flow Rate") == null ? settings.FlowRate : (text("Flow Rate") + " " + text("Flow Unit")).Trim();
            if (int.TryParse(text("Sample Time"), out number)) settings.SampleTime = (uint)number;
            if (int.TryParse(text("Hold Time"), out number)) settings.HoldTime = (uint)number;
            if (int.TryParse(text("Initial Delay"), out number)) settings.InitialDelay = (uint)number;
            if (int.TryParse(text("Sample Cycle"), out number)) settings.SampleCycles = (uint)number;
            if (DateTime.TryParse(text("Calibration Due Date"), out date)) settings.CalibrationDueDate = date;
            bool usersEnabled;
            if (bool.TryParse(text("Users Enabled"), out usersEnabled)) ApexZDeviceStatus.UsersEnabled = usersEnabled;
            // The particle channels (numbered from 1 as the samples number them), which the data
            // collector maps each sample's channels by.
            IDictionary<string, ISetting> layout = driver.Read((IEnumerable<string>)new[] { "Channel Labels", "Channel Enables" }, null);
            var labels = (layout != null && layout.ContainsKey("Channel Labels") ? layout["Channel Labels"]?.Data as System.Collections.IEnumerable : null)?.Cast<object>().Select(o => o?.ToString()).ToList();
            var enables = (layout != null && layout.ContainsKey("Channel Enables") ? layout["Channel Enables"]?.Data as System.Collections.IEnumerable : null)?.Cast<object>().ToList();
            if (labels != null && labels.Count > 0)
            {
                Structure.Channels = labels.Select((label, i) => new ChannelSettings
                {
                    Id = i + 1, ChannelType = "Particle", Name = label, Label = label, Units = "#",
                    Enabled = enables == null || i >= enables.Count || Convert.ToBoolean(enables[i]),
                }).ToList();
            }
            Structure.Status.Initialized = true;
            Structure.Status.Communicating = true;
            RaiseMessage(MessageType.UpdateSettings, Structure);
            return true;
        }

        public override bool Start()
        {
            Structure.Status.Running = true;
            bool started = (bool)driver.Start(false, null);
            Structure.Status.Sampling = started;
            RaiseMessage(MessageType.UpdateStatus, Structure);
            return started;
        }

        public override bool Stop()
        {
            bool stopped = (bool)driver.Stop(false, null);
            Structure.Status.Running = !stopped && Structure.Status.Running;
            Structure.Status.Sampling = !stopped && Structure.Status.Sampling;
            RaiseMessage(MessageType.UpdateStatus, Structure);
            return stopped;
        }

        protected override IDeviceRecord Poll()
        {
            // Samples are pushed by the unit.
            return null;
        }

        public override bool ProcessCommand(string command, IEnumerable<KeyValuePair<string, string>> settings)
        {
            return (bool)driver.ProcessCommand(command, settings ?? Enumerable.Empty<KeyValuePair<string, string>>(), null);
        }

        protected override bool ApplySetting(string key, string value)
        {
            ISetting setting = driver.GetSetting(key);
            if (setting == null)
            {
                return false;
            }
            setting.Data = value;
            // A location the unit does not have raises InvalidLocationException to the caller.
            IDictionary<ISetting, bool> written = driver.Write((IEnumerable<ISetting>)new[] { setting }, null);
            if (written == null || written.Count == 0 || written.Values.Any(w => !w))
            {
                return false;
            }
            int number;
            if (string.Equals(key, LocationSettingKey, StringComparison.OrdinalIgnoreCase) && int.TryParse(value, out number))
            {
                driver.SetLocation(number);
            }
            return base.ApplySetting(key, value);
        }

        public override bool UpdateClock(DateTimeOffset? time = null)
        {
            DateTimeOffset? set = time.HasValue ? driver.SetClock(time.Value, null) : driver.UpdateClock(null);
            return set.HasValue;
        }

        public List<IDeviceRecord> GetHistoricData(int page = 1, int pageSize = 1000, DateTime? startDateTime = null, DateTime? endDateTime = null)
        {
            return driver.GetHistoricData(page, pageSize, startDateTime, endDateTime, new List<int> { Structure.Settings.Location }, false);
        }

        public int GetHistoricDataCount(DateTime? startDateTime = null, DateTime? endDateTime = null)
        {
            return driver.GetHistoricDataCount(startDateTime, endDateTime, new List<int> { Structure.Settings.Location }, false);
        }

        public Dictionary<string, object> GetDataBufferStats()
        {
            return driver.GetDataBufferStats(false);
        }

        public override void Dispose()
        {
            base.Dispose();
            try
            {
                ((IDisposable)driver).Dispose();
            }
            catch (Exception)
            {
            }
        }
    }
}
