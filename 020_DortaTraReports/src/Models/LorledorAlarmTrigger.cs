/*
 * Describes one alarm trigger: four thresholds (alarm and warning, high and low), each with its
 * own enabled flag, plus delays, units and a name. Each threshold's Text property turns its value
 * into a string ready for a report, or a placeholder when that threshold is switched off.
 */
namespace DortaTra.Reports.Models
{
    public class LorledorAlarmTrigger
    {
        #region Members

        /// <summary>
        /// Static and writable, so every instance shares it; assigning it changes the placeholder
        /// that all four Text properties return.
        /// </summary>
        public static string DisabledAlarmText = "-----";

        #endregion

        #region Properties

        public double AlarmHigh { get; set; }
        public bool AlarmHighEnabled { get; set; }

        public string AlarmHighText
        {
            get
            {
                if (!AlarmHighEnabled)
                    return DisabledAlarmText;

                // Formatted with three decimals in the current culture, so 12.5 becomes "12.500";
                // the number is shown only while the matching flag is true.
                return $"{AlarmHigh:f3}";
            }
        }

        public double AlarmLow { get; set; }

        public bool AlarmLowEnabled { get; set; }

        public string AlarmLowText
        {
            get
            {
                if (!AlarmLowEnabled)
                    return DisabledAlarmText;

                return $"{AlarmLow:f3}";
            }
        }

        public string DataType { get; set; }

        public bool DelayAlarms { get; set; }

        public bool DelayWarnings { get; set; }

        public int DelayX { get; set; }

        public int DelayY { get; set; }

        public bool Enabled { get; set; }

        public string Name { get; set; }

        public LorledorUnits Units { get; set; }

        public double WarningHigh { get; set; }

        public bool WarningHighEnabled { get; set; }

        public string WarningHighText
        {
            get
            {
                if (!WarningHighEnabled)
                    return DisabledAlarmText;

                return $"{WarningHigh:f3}";
            }
        }

        public double WarningLow { get; set; }

        public bool WarningLowEnabled { get; set; }

        public string WarningLowText
        {
            get
            {
                if (!WarningLowEnabled)
                    return DisabledAlarmText;

                return $"{WarningLow:f3}";
            }
        }

        #endregion
    }
}
