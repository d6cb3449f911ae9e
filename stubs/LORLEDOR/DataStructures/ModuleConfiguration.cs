// Stands in for the module and watchdog configurations of the absent LORLEDOR.DataStructures
// library, written from their callers (031's AsciiConverter, which loads and encodes them, and the
// ICP DAS points of this stand-in). The text forms are those of the DCON replies:
// $AA2 -> !AATTCCFF (type code, baud code, format bits) and ~AA2 -> !AAETT (enabled, timeout).
using System;
using System.Globalization;
using LORLEDOR.Communication;
using LORLEDOR.Core;

namespace LORLEDOR.DataStructures
{
    public interface IModuleConfiguration
    {
        /// <summary>Two hex digits, e.g. "0D" for +/-20 mA.</summary>
        string TypeCode { get; set; }

        /// <summary>Two hex digits of the baud rate code, e.g. "06" for 9600.</summary>
        string BaudRateCode { get; set; }

        DataFormat Format { get; set; }

        bool ChecksumEnabled { get; set; }

        /// <summary>The input range of the type code in the format; null for an unknown code.</summary>
        IDataConfiguration DataConfiguration { get; }
    }

    public class ModuleConfiguration : IModuleConfiguration
    {
        public string TypeCode { get; set; }
        public string BaudRateCode { get; set; }
        public DataFormat Format { get; set; }
        public bool ChecksumEnabled { get; set; }
        public bool RejectSixtyHertz { get; set; }
        public IDataConfiguration DataConfiguration { get; private set; }

        /// <summary>
        /// Reads "TTCCFF" (an "AA" address in front is skipped); false when the text is not that.
        /// </summary>
        public bool Load(IDataUtility utility, string data)
        {
            if (data == null)
            {
                return false;
            }
            if (data.Length == 8)
            {
                data = data.Substring(2);
            }
            int type, baud, flags;
            if (data.Length != 6
                || !int.TryParse(data.Substring(0, 2), NumberStyles.HexNumber, CultureInfo.InvariantCulture, out type)
                || !int.TryParse(data.Substring(2, 2), NumberStyles.HexNumber, CultureInfo.InvariantCulture, out baud)
                || !int.TryParse(data.Substring(4, 2), NumberStyles.HexNumber, CultureInfo.InvariantCulture, out flags))
            {
                return false;
            }

            TypeCode = data.Substring(0, 2).ToUpperInvariant();
            BaudRateCode = data.Substring(2, 2).ToUpperInvariant();
            Format = (DataFormat)(flags & 0x03);
            ChecksumEnabled = (flags & 0x40) != 0;
            RejectSixtyHertz = (flags & 0x80) != 0;
            DataConfiguration = utility == null ? null : utility.GetDataConfigurationType(TypeCode, Format);
            return true;
        }

        /// <summary>
        /// The "TTCCFF" text of this configuration.
        /// </summary>
        public override string ToString()
        {
            int flags = ((int)Format & 0x03) | (ChecksumEnabled ? 0x40 : 0) | (RejectSixtyHertz ? 0x80 : 0);
            return (TypeCode ?? "00") + (BaudRateCode ?? "06") + flags.ToString("X2");
        }
    }

    public interface IWatchdogConfiguration
    {
        bool Enabled { get; set; }

        /// <summary>The host watchdog timeout, 0.1 s to 25.5 s.</summary>
        TimeSpan Timeout { get; set; }
    }

    public class WatchdogConfiguration : IWatchdogConfiguration
    {
        public bool Enabled { get; set; }
        public TimeSpan Timeout { get; set; }

        /// <summary>
        /// Reads "ETT": E is 0 or 1, TT the timeout in tenths of a second as hex.
        /// </summary>
        public bool Load(string data)
        {
            int tenths;
            if (data == null || data.Length != 3 || (data[0] != '0' && data[0] != '1')
                || !int.TryParse(data.Substring(1, 2), NumberStyles.HexNumber, CultureInfo.InvariantCulture, out tenths))
            {
                return false;
            }
            Enabled = data[0] == '1';
            Timeout = TimeSpan.FromMilliseconds(tenths * 100);
            return true;
        }

        public override string ToString()
        {
            int tenths = Math.Max(0, Math.Min(255, (int)Math.Round(Timeout.TotalMilliseconds / 100)));
            return (Enabled ? "1" : "0") + tenths.ToString("X2");
        }
    }
}
