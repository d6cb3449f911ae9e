// Stands in for the ICP DAS points of the absent LORLEDOR.Instrument.Class library (DconPoint,
// IcpDas7017Point, IcpDas7045Point), written from their callers (005's DriverRtIcpDas7017/7045 and
// their settings). The DCON text is converted by 031's AsciiConverter and DataUtility, found by name
// at run time because 031 builds on this assembly.
using System;
using System.Collections.Generic;
using System.Globalization;
using System.Linq;
using LORLEDOR.Communication;
using LORLEDOR.Core;
using LORLEDOR.DataStructures;

namespace LORLEDOR.Instrument.Class.DconPoint
{
    /// <summary>
    /// 031's codec, loaded once.
    /// </summary>
    public static class DconCodec
    {
        public const string AssemblyName = "LORLEDOR.Communication.IcpDas.Dcon";

        private static readonly Lazy<IAsciiConverter> converter = new Lazy<IAsciiConverter>(() => (IAsciiConverter)Create("AsciiConverter"));
        private static readonly Lazy<IDataUtility> utility = new Lazy<IDataUtility>(() => (IDataUtility)Create("DataUtility"));

        public static IAsciiConverter Converter => converter.Value;

        public static IDataUtility Utility => utility.Value;

        private static object Create(string typeName)
        {
            Type type = Type.GetType("LORLEDOR.Communication.IcpDas.Dcon." + typeName + ", " + AssemblyName, true);
            return Activator.CreateInstance(type);
        }
    }

    /// <summary>
    /// A module on a DCON connection, at the point's "Slave Address".
    /// </summary>
    public abstract class DconPoint : InstrumentPoint
    {
        protected DconPoint(Guid id, IConnectionPoint connectionPoint, int location, IEnumerable<KeyValuePair<string, string>> settings)
            : base(id, connectionPoint, location, settings)
        {
            Structure.Settings.ProductName = "ICP DAS";
        }

        public ModuleConfiguration moduleConfig;

        protected DconConnection Dcon => ConnectionPoint?.Connection as DconConnection;

        /// <summary>
        /// The module address as two hex digits.
        /// </summary>
        protected string Address
        {
            get
            {
                int address;
                int.TryParse(Structure.Settings.SlaveAddress, out address);
                return address.ToString("X2");
            }
        }

        protected IAsciiConverter Converter => DconCodec.Converter;

        /// <summary>
        /// Sends a command and returns the reply when it starts with the expected mark
        /// ('!' or '>'), else null.
        /// </summary>
        protected string Query(string command, char mark)
        {
            string reply = Dcon?.Query(command);
            return reply != null && reply.Length > 0 && reply[0] == mark ? reply : null;
        }

        /// <summary>
        /// Asks the module its name ($AAM) and configuration ($AA2).
        /// </summary>
        public override bool Initialize()
        {
            string name = Query("$" + Address + "M", '!');
            if (name == null || name.Length < 4)
            {
                return false;
            }
            Structure.Settings.ModelName = name.Substring(3);
            Structure.Settings.SerialNumber = string.Format("{0}-{1}-{2}", Structure.Settings.ModelName, ConnectionPoint.Id.ToString("N").Substring(0, 8), Address);

            string configuration = Query("$" + Address + "2", '!');
            if (configuration != null && configuration.Length >= 9)
            {
                moduleConfig = Converter.ConvertAscii(null, new DconSetting("Module Configuration", typeof(IModuleConfiguration)), configuration.Substring(3, 6)) as ModuleConfiguration;
            }
            Structure.Status.Initialized = true;
            RaiseMessage(MessageType.UpdateSettings, Structure);
            return true;
        }

        protected override IDeviceRecord Poll()
        {
            if (!Structure.Status.Initialized && !Initialize())
            {
                return null;
            }
            return Read();
        }

        protected abstract IDeviceRecord Read();
    }
}

namespace LORLEDOR.Instrument.Class.IcpDas_7017
{
    using LORLEDOR.Instrument.Class.DconPoint;

    /// <summary>
    /// An I-7017: eight analog inputs read together with #AA.
    /// </summary>
    public class IcpDas7017Point : DconPoint
    {
        public const int AnalogChannelCount = 8;
        public const string ChannelFormat = "Analog Channel {0:D3} ";

        public IcpDas7017Point(Guid id, IConnectionPoint connectionPoint, int location, IEnumerable<KeyValuePair<string, string>> settings)
            : base(id, connectionPoint, location, settings)
        {
            for (int i = 1; i <= AnalogChannelCount; i++)
            {
                Structure.Channels.Add(new ChannelSettings { Id = i, ChannelType = "Analog", Name = string.Format(ChannelFormat, i).Trim(), Label = string.Format(ChannelFormat, i).Trim(), Units = "mA", Enabled = true });
            }
        }

        protected override IDeviceRecord Read()
        {
            string reply = Query("#" + Address, '>');
            if (reply == null)
            {
                return null;
            }

            IDataConfiguration configuration = moduleConfig?.DataConfiguration ?? DconCodec.Utility.GetDataConfigurationType("0D", DataFormat.Engineering);
            var readings = Converter.ConvertAscii(configuration, new DconSetting("Analog Data", typeof(IList<KeyValuePair<int, double>>)), reply.Substring(1)) as IList<KeyValuePair<int, double>>;
            if (readings == null)
            {
                return null;
            }

            DeviceRecord record = NewRecord();
            foreach (ChannelSettings channel in Structure.Channels)
            {
                int line;
                double scalar, offset;
                string prefix = string.Format(ChannelFormat, channel.Id);
                if (!int.TryParse(GetSetting(prefix + "Line Number"), out line)) line = channel.Id - 1;
                if (!double.TryParse(GetSetting(prefix + "Scalar"), NumberStyles.Float, CultureInfo.InvariantCulture, out scalar)) scalar = 1;
                if (!double.TryParse(GetSetting(prefix + "Offset"), NumberStyles.Float, CultureInfo.InvariantCulture, out offset)) offset = 0;

                var reading = readings.Where(r => r.Key == line).ToList();
                if (reading.Count == 0)
                {
                    continue;
                }
                record.Channels.Add(new ChannelRecord
                {
                    Id = channel.Id,
                    ChannelType = channel.ChannelType,
                    Label = channel.Label,
                    // The reader parses the value in its own culture.
                    Value = (reading[0].Value * scalar + offset).ToString(CultureInfo.CurrentCulture),
                    Settings = channel,
                });
            }
            return record;
        }
    }
}

namespace LORLEDOR.Instrument.Class.IcpDas_7045
{
    using LORLEDOR.Instrument.Class.DconPoint;

    /// <summary>
    /// An I-7045: sixteen relay outputs (@AA reads and writes them), power-on and safe values
    /// (~AA5P, ~AA5S take the present outputs) and the host watchdog (~AA2, ~AA3ETT, ~AA0, ~AA1).
    /// </summary>
    public class IcpDas7045Point : DconPoint
    {
        public const int RelayCount = 16;
        public const string ChannelOnFormat = "Digital_Out Channel {0:D3} On";
        public const string ChannelLineFormat = "Digital_Out Channel {0:D3} Line Number";
        public const string PowerOnFormat = "Digital_Out PowerOn {0:D3}";
        public const string SafeFormat = "Digital_Out Safe {0:D3}";
        public const string WatchdogEnabledKey = "Watchdog Enabled";
        public const string WatchdogTimeoutKey = "Watchdog Timeout";
        public const string WatchdogAutoResetKey = "Watchdog Auto Reset";

        private static readonly string[] Lines = Enumerable.Range(0, RelayCount).Select(i => "DO" + i).ToArray();

        private readonly Bitmap outputs = new Bitmap(Lines);
        private readonly Bitmap powerOn = new Bitmap(Lines);
        private readonly Bitmap safe = new Bitmap(Lines);
        private bool outputsChanged, powerOnChanged, safeChanged, watchdogChanged;

        public WatchdogConfiguration watchdogConfig;

        public IcpDas7045Point(Guid id, IConnectionPoint connectionPoint, int location, IEnumerable<KeyValuePair<string, string>> settings)
            : base(id, connectionPoint, location, settings)
        {
            for (int i = 1; i <= RelayCount; i++)
            {
                Structure.Channels.Add(new ChannelSettings { Id = i, ChannelType = "Digital", Name = "Digital_Out Channel " + i.ToString("D3"), Label = "Relay " + i, Enabled = true });
                bool on;
                outputs[LineOf(i)] = bool.TryParse(GetSetting(string.Format(ChannelOnFormat, i)), out on) && on;
            }
        }

        public IBitmap Outputs => outputs;

        private int LineOf(int channel)
        {
            int line;
            return int.TryParse(GetSetting(string.Format(ChannelLineFormat, channel)), out line) && line >= 0 && line < RelayCount ? line : channel - 1;
        }

        public override bool Initialize()
        {
            if (!base.Initialize())
            {
                return false;
            }
            string watchdog = Query("~" + Address + "2", '!');
            if (watchdog != null && watchdog.Length >= 6)
            {
                watchdogConfig = Converter.ConvertAscii(null, new DconSetting("Watchdog Configuration", typeof(IWatchdogConfiguration)), watchdog.Substring(3, 3)) as WatchdogConfiguration;
            }
            // The module takes the outputs the settings hold.
            outputsChanged = true;
            return FlushSettings();
        }

        protected override IDeviceRecord Read()
        {
            // A host watchdog timeout puts the module in its safe state until it is reset.
            string status = Query("~" + Address + "0", '!');
            bool timedOut = status != null && status.Length >= 5 && (Convert.ToInt32(status.Substring(3, 2), 16) & 0x04) != 0;
            bool autoReset;
            if (timedOut && bool.TryParse(GetSetting(WatchdogAutoResetKey), out autoReset) && autoReset)
            {
                Query("~" + Address + "1", '!');
                outputsChanged = true;
                FlushSettings();
                timedOut = false;
            }

            string reply = Query("@" + Address, '>');
            if (reply == null)
            {
                return null;
            }
            object read = Converter.ConvertAscii(null, new DconSetting("Digital Output", typeof(IBitmap)), reply.Substring(1));
            if (read == null)
            {
                return null;
            }
            int states = (int)read & 0xFFFF;

            DeviceRecord record = NewRecord();
            record.InstrumentStatus.StatusList = new List<KeyValuePair<string, bool>> { new KeyValuePair<string, bool>("Watchdog Timeout", timedOut) };
            foreach (ChannelSettings channel in Structure.Channels)
            {
                record.Channels.Add(new ChannelRecord
                {
                    Id = channel.Id,
                    ChannelType = channel.ChannelType,
                    Label = channel.Label,
                    Value = (states & (1 << LineOf(channel.Id))) != 0 ? "1" : "0",
                    Settings = channel,
                });
            }
            return record;
        }

        protected override bool ApplySetting(string key, string value)
        {
            bool flag;
            int number;
            for (int i = 0; i < RelayCount; i++)
            {
                if (string.Equals(key, string.Format(ChannelOnFormat, i + 1), StringComparison.OrdinalIgnoreCase))
                {
                    if (!bool.TryParse(value, out flag)) return false;
                    outputs[LineOf(i + 1)] = flag;
                    outputsChanged = true;
                    return true;
                }
                if (string.Equals(key, string.Format(PowerOnFormat, i), StringComparison.OrdinalIgnoreCase))
                {
                    if (!bool.TryParse(value, out flag)) return false;
                    powerOn[i] = flag;
                    powerOnChanged = true;
                    return true;
                }
                if (string.Equals(key, string.Format(SafeFormat, i), StringComparison.OrdinalIgnoreCase))
                {
                    if (!bool.TryParse(value, out flag)) return false;
                    safe[i] = flag;
                    safeChanged = true;
                    return true;
                }
            }
            if (string.Equals(key, WatchdogEnabledKey, StringComparison.OrdinalIgnoreCase))
            {
                if (!bool.TryParse(value, out flag)) return false;
                watchdogConfig = watchdogConfig ?? new WatchdogConfiguration { Timeout = TimeSpan.FromSeconds(25) };
                watchdogConfig.Enabled = flag;
                watchdogChanged = true;
                return true;
            }
            if (string.Equals(key, WatchdogTimeoutKey, StringComparison.OrdinalIgnoreCase))
            {
                if (!int.TryParse(value, out number) || number < 0) return false;
                watchdogConfig = watchdogConfig ?? new WatchdogConfiguration();
                watchdogConfig.Timeout = TimeSpan.FromMilliseconds(number);
                watchdogChanged = true;
                return true;
            }
            return base.ApplySetting(key, value);
        }

        protected override bool FlushSettings()
        {
            if (Dcon == null)
            {
                return false;
            }
            bool success = true;
            if (powerOnChanged)
            {
                success &= WriteOutputs(powerOn) && Query("~" + Address + "5P", '!') != null;
                powerOnChanged = false;
                outputsChanged = true;
            }
            if (safeChanged)
            {
                success &= WriteOutputs(safe) && Query("~" + Address + "5S", '!') != null;
                safeChanged = false;
                outputsChanged = true;
            }
            if (outputsChanged)
            {
                success &= WriteOutputs(outputs);
                outputsChanged = false;
            }
            if (watchdogChanged && watchdogConfig != null)
            {
                string text = Converter.ConvertToAscii(null, new DconSetting("Watchdog Configuration", typeof(IWatchdogConfiguration)), watchdogConfig);
                success &= text != null && Query("~" + Address + "3" + text, '!') != null;
                watchdogChanged = false;
            }
            return success;
        }

        private bool WriteOutputs(IBitmap bitmap)
        {
            string text = Converter.ConvertToAscii(null, new DconSetting("Digital Output", typeof(IBitmap)), bitmap);
            return text != null && Query("@" + Address + text, '>') != null;
        }
    }
}
