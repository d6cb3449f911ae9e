using System;
using System.Globalization;
using System.Windows.Data;
using ApexZDriver.v200.Concretes;

namespace QuaveTix.ValueConverters
{
    /// <summary>
    /// Shows one channel's count of a downloaded sample. The parameter is "channel|includeDisabled":
    /// a channel the sample's preset (or certification) left disabled shows nothing unless
    /// includeDisabled is True.
    /// </summary>
    public class ApexChannelDisplay : IValueConverter
    {
        public object Convert(object value, Type targetType, object parameter, CultureInfo culture)
        {
            if (!(value is SimplifiedSample sample) || !(parameter is string text))
                return string.Empty;

            var parts = text.Split('|');
            if (!int.TryParse(parts[0], NumberStyles.Integer, CultureInfo.InvariantCulture, out var channel) ||
                sample.channelData == null || channel < 0 || channel >= sample.channelData.Count)
                return string.Empty;

            var includeDisabled = parts.Length > 1 && bool.TryParse(parts[1], out var include) && include;
            var enabled = (sample.preset?.channelParam ?? sample.certification?.channelParam)?.channelEnable;
            // Without a channel set-up every channel counts as enabled.
            if (!includeDisabled && enabled != null && channel < enabled.Count && !enabled[channel])
                return string.Empty;

            return sample.channelData[channel];
        }

        public object ConvertBack(object value, Type targetType, object parameter, CultureInfo culture)
        {
            // One-way only.
            throw new NotSupportedException();
        }
    }
}
