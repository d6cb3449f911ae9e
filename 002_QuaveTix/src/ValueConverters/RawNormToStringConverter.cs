/*
 * Translates between stored raw/norm mode codes and their display labels in both binding
 * directions.
 */
using System;
using System.Globalization;
using System.Windows.Data;

namespace QuaveTix.ValueConverters
{
    class RawNormToStringConverter : IValueConverter
    {
        public object Convert(object value, Type targetType, object parameter, CultureInfo culture)
        {
            var displayString = string.Empty;

            if (value != null)
            {
                // Only the "raw" test ignores case, so "RAW" shows as "Raw". "RawAndNorm" matches
                // neither test and falls through to "Norm", and null gives an empty string.
                if (value.ToString() == "rawAndNorm")
                {
                    displayString = "Raw and Norm";
                }
                else if (value.ToString().ToLower() == "raw")
                {
                    displayString = "Raw";
                }
                else
                {
                    displayString = "Norm";
                }
            }

            return displayString;
        }

        public object ConvertBack(object value, Type targetType, object parameter, CultureInfo culture)
        {
            var dataString = string.Empty;

            if (value != null)
            {
                // The same pattern in reverse: "Raw and Norm" must match exactly, "raw" in any
                // case gives "raw", and every other non-null label becomes "norm".
                if (value.ToString() == "Raw and Norm")
                {
                    dataString = "rawAndNorm";
                }
                else if (value.ToString().ToLower() == "raw")
                {
                    dataString = "raw";
                }
                else
                {
                    dataString = "norm";
                }
            }

            return dataString; 
        }
    }
}
