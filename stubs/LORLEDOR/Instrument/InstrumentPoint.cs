// Stands in for IInstrumentPoint of the absent LORLEDOR.Instrument.Class library, written from its
// callers (005's data-collector drivers, 015's DataCollector), with a base that polls the
// instrument every sample time while it runs and hands each sample up.
using System;
using System.Collections.Generic;
using System.Linq;
using System.Threading;
using LORLEDOR.Communication;
using LORLEDOR.Core;
using LORLEDOR.DataStructures;

namespace LORLEDOR.Instrument.Class
{
    public interface IInstrumentPoint : IDisposable
    {
        Guid Id { get; }

        IInstrumentStructure Structure { get; }

        /// <summary>
        /// The point's settings as name/value pairs, as the setting cache keeps them.
        /// </summary>
        IEnumerable<KeyValuePair<string, string>> Settings { get; }

        event NewSample OnNewSample;

        event NewMessage OnNewMessage;

        bool Start();

        bool Stop();

        bool ProcessCommand(string command, IEnumerable<KeyValuePair<string, string>> settings);

        /// <summary>
        /// Applies the settings to the instrument; one result per setting and a "SaveSettings"
        /// entry that says whether they were kept in the setting cache.
        /// </summary>
        IEnumerable<KeyValuePair<string, bool>> ChangeSettings(IEnumerable<KeyValuePair<string, string>> settings);

        bool SaveSettings();

        bool UpdateClock(DateTimeOffset? time = null);

        bool StartFullCacheDownload();
    }

    public abstract class InstrumentPoint : IInstrumentPoint
    {
        public const string SampleTimeSettingKey = "Sample Time";
        public const string SlaveAddressSettingKey = "Slave Address";
        public const string LocationSettingKey = "Location Number";
        public const int DefaultSampleTime = 60;

        private readonly List<KeyValuePair<string, string>> settings;
        private readonly object pollLock = new object();
        private Timer pollTimer;

        protected InstrumentPoint(Guid id, IConnectionPoint connectionPoint, int location, IEnumerable<KeyValuePair<string, string>> settings)
        {
            ConnectionPoint = connectionPoint;
            this.settings = (settings ?? Enumerable.Empty<KeyValuePair<string, string>>()).ToList();
            SetSetting(LocationSettingKey, location.ToString());

            int sampleTime;
            var deviceSettings = new DeviceSettings
            {
                Location = location,
                SlaveAddress = GetSetting(SlaveAddressSettingKey),
                SampleTime = (uint)(int.TryParse(GetSetting(SampleTimeSettingKey), out sampleTime) && sampleTime > 0 ? sampleTime : DefaultSampleTime),
            };
            Structure = new InstrumentStructure
            {
                Id = id,
                ConnectionId = connectionPoint == null ? Guid.Empty : connectionPoint.Id,
                Settings = deviceSettings,
                Status = new DeviceStatus(),
            };
        }

        public event NewSample OnNewSample;

        public event NewMessage OnNewMessage;

        public Guid Id => Structure.Id;

        public IInstrumentStructure Structure { get; protected set; }

        public IConnectionPoint ConnectionPoint { get; }

        /// <summary>
        /// Keeps the point's settings in the setting cache; set by the InstrumentController.
        /// </summary>
        public Func<IInstrumentPoint, bool> SaveHandler { get; set; }

        public IEnumerable<KeyValuePair<string, string>> Settings
        {
            get { lock (settings) { return settings.ToArray(); } }
        }

        public string GetSetting(string key)
        {
            lock (settings)
            {
                return settings.LastOrDefault(s => string.Equals(s.Key, key, StringComparison.OrdinalIgnoreCase)).Value;
            }
        }

        protected void SetSetting(string key, string value)
        {
            lock (settings)
            {
                settings.RemoveAll(s => string.Equals(s.Key, key, StringComparison.OrdinalIgnoreCase));
                settings.Add(new KeyValuePair<string, string>(key, value));
            }
        }

        /// <summary>
        /// Reads what the instrument tells about itself; true when it answered.
        /// </summary>
        public virtual bool Initialize()
        {
            return true;
        }

        public virtual bool Start()
        {
            lock (pollLock)
            {
                Structure.Status.Running = true;
                Structure.Status.Sampling = true;
                int period = (int)(Structure.Settings.SampleTime ?? DefaultSampleTime) * 1000;
                pollTimer?.Dispose();
                pollTimer = new Timer(_ => PollOnce(), null, 0, period);
            }
            RaiseMessage(MessageType.UpdateStatus, Structure);
            return true;
        }

        public virtual bool Stop()
        {
            lock (pollLock)
            {
                pollTimer?.Dispose();
                pollTimer = null;
                Structure.Status.Running = false;
                Structure.Status.Sampling = false;
            }
            RaiseMessage(MessageType.UpdateStatus, Structure);
            return true;
        }

        /// <summary>
        /// One poll: reads a sample and hands it up; a change of the communicating state is
        /// reported as an UpdateStatus message.
        /// </summary>
        public void PollOnce()
        {
            IDeviceRecord record = null;
            bool wasCommunicating;
            if (!Monitor.TryEnter(pollLock))
            {
                // The previous poll is still waiting for the instrument.
                return;
            }
            try
            {
                if (!Structure.Status.Running)
                {
                    return;
                }
                wasCommunicating = Structure.Status.Communicating;
                try
                {
                    record = Poll();
                }
                catch (Exception)
                {
                    record = null;
                }
                Structure.Status.Communicating = record != null;
                if (record != null)
                {
                    Structure.Status.LastContact = DateTimeOffset.Now;
                }
            }
            finally
            {
                Monitor.Exit(pollLock);
            }

            if (wasCommunicating != Structure.Status.Communicating)
            {
                RaiseMessage(MessageType.UpdateStatus, Structure);
            }
            if (record != null)
            {
                RaiseSample(record);
            }
        }

        /// <summary>
        /// Reads one sample from the instrument; null when it did not answer.
        /// </summary>
        protected abstract IDeviceRecord Poll();

        protected void RaiseSample(IDeviceRecord record)
        {
            OnNewSample?.Invoke(record);
        }

        protected void RaiseMessage(MessageType type, object data)
        {
            OnNewMessage?.Invoke(new ServiceMessage { Type = type.ToString(), Data = data, Success = true, Origin = Id.ToString() });
        }

        /// <summary>
        /// A record stamped now with this point's location, settings and status.
        /// </summary>
        protected DeviceRecord NewRecord()
        {
            return new DeviceRecord
            {
                TimeStamp = DateTimeOffset.Now,
                SampleTime = Structure.Settings.SampleTime,
                Location = Structure.Settings.Location,
                InstrumentSettings = (DeviceSettings)Structure.Settings,
                InstrumentStatus = (DeviceStatus)Structure.Status,
                Type = SampleType.Streaming.ToString(),
            };
        }

        public virtual bool ProcessCommand(string command, IEnumerable<KeyValuePair<string, string>> settings)
        {
            switch (command)
            {
                case "Start":
                case "StartInstrument":
                    return Start();
                case "Stop":
                case "StopInstrument":
                    return Stop();
                case "UpdateClock":
                    return UpdateClock();
                case "EnableRemoteControl":
                case "EnableLocalControl":
                    // These modules have no local keypad to lock, so there is nothing to switch.
                    return true;
                default:
                    return false;
            }
        }

        public virtual IEnumerable<KeyValuePair<string, bool>> ChangeSettings(IEnumerable<KeyValuePair<string, string>> settings)
        {
            var results = new List<KeyValuePair<string, bool>>();
            foreach (var setting in (settings ?? Enumerable.Empty<KeyValuePair<string, string>>()).ToList())
            {
                bool applied = ApplySetting(setting.Key, setting.Value);
                if (applied)
                {
                    SetSetting(setting.Key, setting.Value);
                }
                results.Add(new KeyValuePair<string, bool>(setting.Key, applied));
            }

            if (!FlushSettings())
            {
                results = results.Select(r => new KeyValuePair<string, bool>(r.Key, false)).ToList();
            }
            results.Add(new KeyValuePair<string, bool>("SaveSettings", SaveSettings()));
            RaiseMessage(MessageType.UpdateSettings, Structure);
            return results;
        }

        /// <summary>
        /// Takes one setting; the base knows the sample time and the location.
        /// </summary>
        protected virtual bool ApplySetting(string key, string value)
        {
            int number;
            if (string.Equals(key, SampleTimeSettingKey, StringComparison.OrdinalIgnoreCase))
            {
                if (!int.TryParse(value, out number) || number <= 0)
                {
                    return false;
                }
                Structure.Settings.SampleTime = (uint)number;
                lock (pollLock)
                {
                    pollTimer?.Change(number * 1000, number * 1000);
                }
                return true;
            }
            if (string.Equals(key, LocationSettingKey, StringComparison.OrdinalIgnoreCase))
            {
                if (!int.TryParse(value, out number))
                {
                    return false;
                }
                Structure.Settings.Location = number;
                return true;
            }
            return true;
        }

        /// <summary>
        /// Writes what ApplySetting gathered to the instrument; false when it refused.
        /// </summary>
        protected virtual bool FlushSettings()
        {
            return true;
        }

        public bool SaveSettings()
        {
            return SaveHandler == null || SaveHandler(this);
        }

        public virtual bool UpdateClock(DateTimeOffset? time = null)
        {
            // The modules keep no clock: samples are stamped when they are read.
            return false;
        }

        public virtual bool StartFullCacheDownload()
        {
            // The modules keep no buffer.
            return false;
        }

        public virtual void Dispose()
        {
            lock (pollLock)
            {
                pollTimer?.Dispose();
                pollTimer = null;
                Structure.Status.Running = false;
                Structure.Status.Sampling = false;
            }
        }
    }
}

namespace LORLEDOR.Instrument.Class
{
    using LORLEDOR.Communication;
    using LORLEDOR.DataStructures;

    /// <summary>
    /// A point for an instrument whose kind is not known (yet): it keeps its settings and reads
    /// nothing.
    /// </summary>
    public class GenericPoint : InstrumentPoint
    {
        public GenericPoint(Guid id, IConnectionPoint connectionPoint, int location, IEnumerable<KeyValuePair<string, string>> settings)
            : base(id, connectionPoint, location, settings)
        {
        }

        protected override IDeviceRecord Poll()
        {
            return null;
        }
    }
}
