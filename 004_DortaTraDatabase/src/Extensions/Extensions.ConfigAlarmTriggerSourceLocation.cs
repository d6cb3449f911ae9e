/*
 * Resolves the location that an alarm trigger source points at to its long display name through
 * LocationServices.Items. It yields an empty string when the lookup gives null, so callers can
 * show the result directly.
 */
using DortaTra.Database.Locations;
using DortaTra.DataStructures.Alarming;
using DortaTra.DataStructures.Locations;

namespace DortaTra.Database.Extensions
{
    public static class ConfigAlarmTriggerSourceLocationExtensions
    {
        public static string LocationName(this ConfigAlarmTriggerSourceLocation configAlarmTriggerSourceLocation)
        {
            ConfigLocation cfgLocation = null;
            cfgLocation = LocationServices.Items[configAlarmTriggerSourceLocation.LocationID];
            if (cfgLocation == null)
            {
                return string.Empty;
            }
            return cfgLocation.NameLong;
        }
    }
}
