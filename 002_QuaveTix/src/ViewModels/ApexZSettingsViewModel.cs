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
            TimeSpan offet = timeZone.BaseUtcOffset;
            int newTimezoneSetting;

            // The offset is encoded as hours*100 plus minutes with the sign carried through.
            // UTC-03:30 gives -330, and UTC+05:30 gives 530.
            if (offet.Hours < 0)
            {
                newTimezoneSetting = offet.Hours * 100 - Math.Abs(offet.Minutes);
            }
            else
            {
                newTimezoneSetting = offet.Hours * 100 + offet.Minutes;
            }

            return newTimezoneSetting;
        }
    }
}
