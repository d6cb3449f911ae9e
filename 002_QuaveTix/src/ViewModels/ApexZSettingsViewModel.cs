using System;

namespace QuaveTix.ViewModels
{
    /// <summary>
    /// Conversions between the PC's settings and the instrument's setting values.
    /// </summary>
    public class ApexZSettingsViewModel
    {
        /// <summary>
        /// Daylight saving is sent as a separate flag, so the zone's base offset is used.
        /// </summary>
        public int TimeZoneInfoToApexZTimeZone(TimeZoneInfo timeZone)
        {
            TimeSpan offset = timeZone.BaseUtcOffset;
            int newTimezoneSetting;

            // The offset is encoded as hours*100 plus minutes with the sign carried through.
            // UTC-03:30 gives -330, and UTC+05:30 gives 530.
            if (offset.Hours < 0)
            {
                newTimezoneSetting = offset.Hours * 100 - Math.Abs(offset.Minutes);
            }
            else
            {
                newTimezoneSetting = offset.Hours * 100 + offset.Minutes;
            }

            return newTimezoneSetting;
        }
    }
}
