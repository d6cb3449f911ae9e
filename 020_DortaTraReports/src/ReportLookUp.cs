/*
 * Turns location numbers into display names for reports by looking them up in
 * LocationServices.Items, with a numbered fallback for empty slots. The long and string overloads
 * forward to the int versions and return "Unknown" if conversion or lookup throws.
 */
using System;

using DortaTra.Database.Locations;
using DortaTra.DataStructures.Alarming;

namespace DortaTra.Reports
{
    public static class ReportLookUp
    {
        #region Members

        #region Public

        public static string GetLocationName(int locationNumber)
        {
            // An empty slot gives a zero-padded fallback, so 7 becomes "Location 007"; the int
            // overload catches nothing, so any exception from the indexer reaches the caller.
            if (LocationServices.Items[locationNumber] == null)
                return $"Location {locationNumber:d3}";

            return LocationServices.Items[locationNumber].NameLong;
        }

        public static string GetLocationName(long locationNumber)
        {
            try
            {
                return GetLocationName((int) locationNumber);
            }
            catch (Exception)
            {
                return "Unknown";
            }
        }

        public static string GetLocationName(string locationNumber)
        {
            try
            {
                // int.Parse throws on null, non-numeric or out-of-range text such as "abc", which
                // lands in the catch and returns "Unknown".
                return GetLocationName(int.Parse(locationNumber));
            }
            catch (Exception)
            {
                return "Unknown";
            }
        }

        public static string GetLocationShortName(int locationNumber)
        {
            // The same rule as the long name but with a shorter prefix, so 7 becomes "LOC007".
            if (LocationServices.Items[locationNumber] == null)
                return $"LOC{locationNumber:d3}";

            return LocationServices.Items[locationNumber].NameShort;
        }

        public static string GetLocationShortName(long locationNumber)
        {
            try
            {
                return GetLocationShortName((int) locationNumber);
            }
            catch (Exception)
            {
                return "Unknown";
            }
        }

        public static string GetLocationShortName(string locationNumber)
        {
            try
            {
                return GetLocationShortName(int.Parse(locationNumber));
            }
            catch (Exception)
            {
                return "Unknown";
            }
        }

        #endregion

        #endregion
    }
}
