/*
 * Maps stored print data format codes to display labels and back for a two-way binding.
 */
using System;
using System.Globalization;
using System.Windows.Data;

namespace QuaveTix.ValueConverters
{
    class PrintDataFormatConverter : IValueConverter
    {
        public object Convert(object value, Type targetType, object parameter, CultureInfo culture)
        {
            var displayString = string.Empty;

            if (value != null)
            {
                // The comparison is exact and case-sensitive, so any non-null value other than
                // "cumuAndDiff" or "cumu" shows as "Diff", and null shows as an empty string.
                if (value.ToString() == "cumuAndDiff")
                {
                    displayString = "Cumu and Diff";
                }
                else if (value.ToString() == "cumu")
                {
                    displayString = "Cumu";
                }
                else
                {
                    displayString = "Diff";
                }
            }

            return displayString;
        }

        public object ConvertBack(object value, Type targetType, object parameter, CultureInfo culture)
        {
            var dataString = string.Empty;

            if (value != null)
            {
                // Mirrors Convert: each of the three labels converts back to its code, any other
                // non-null text falls back to "diff", and null yields an empty string.
                if (value.ToString() == "Cumu and Diff")
                {
                    dataString = "cumuAndDiff";
                }
                else if (value.ToString() == "Cumu")
                {
                    dataString = "cumu";
                }
                else
                {
                    dataString = "diff";
                }
            }

            return dataString;
        }
    }
}
