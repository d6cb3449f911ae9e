/*
 * Parses a dotted firmware string of exactly three integer parts and sorts it into one of the
 * FirmwareLabel groups.
 */
namespace QuaveTix.ViewModels
{
    public class FirmwareVersion
    {
        public FirmwareLabel Label { get; set; }
        public int Major { get; set; }
        public int Minor { get; set; }
        public int Build { get; set; }

        public FirmwareVersion(string fwstring)
        {
            var split = fwstring.Split('.');
            // Any other number of parts sets all three values to -1, which then falls through to
            // Fw10; parts that are not integers make int.Parse throw instead.
            if (split.Length != 3)
            {
                Major = -1;
                Minor = -1;
                Build = -1;
            }
            else
            {
                Major = int.Parse(split[0]);
                Minor = int.Parse(split[1]);
                Build = int.Parse(split[2]);
            }
            SetFirmwarLabel();
        }

        /// <summary>
        /// Examples: "2.1.0" and "3.0.4" give Fw21, "2.0.4" gives Fw20, and "1.9.9" gives Fw10.
        /// </summary>
        void SetFirmwarLabel()
        {
            Label = FirmwareLabel.Fw00;
            // Fw21 covers any major above 2 and 2.x with a minor above 0; the remaining 2.0 case
            // gives Fw20, and anything below major 2 ends at Fw10.
            if (Major > 2 || (Major == 2 && Minor > 0))
            {
                Label = FirmwareLabel.Fw21;
                return;
            }
            else if (Major >= 2 && Minor == 0)
            {
                Label = FirmwareLabel.Fw20;
                return;
            }
            Label = FirmwareLabel.Fw10;
            return;
        }

    }

}
