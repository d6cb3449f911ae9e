// Stands in for Telerik's RadWatermarkTextBox: a TextBox that shows WatermarkContent while empty.
using System.Windows;
using System.Windows.Controls;

namespace Telerik.Windows.Controls
{
    public class RadWatermarkTextBox : TextBox
    {
        public static readonly DependencyProperty WatermarkContentProperty =
            DependencyProperty.Register(nameof(WatermarkContent), typeof(object), typeof(RadWatermarkTextBox),
                new PropertyMetadata(null, (d, e) => ((RadWatermarkTextBox)d).UpdateWatermark()));

        public RadWatermarkTextBox()
        {
            Loaded += (sender, e) => UpdateWatermark();
        }

        public object WatermarkContent
        {
            get => GetValue(WatermarkContentProperty);
            set => SetValue(WatermarkContentProperty, value);
        }

        protected override void OnTextChanged(TextChangedEventArgs e)
        {
            base.OnTextChanged(e);
            UpdateWatermark();
        }

        private void UpdateWatermark()
        {
            // The watermark is an adorner here, not part of the control template as in Telerik's
            // box, so it shows only under an adorner layer.
            WatermarkAdorner.Update(this, WatermarkContent, string.IsNullOrEmpty(Text));
        }
    }
}
