// Stands in for Telerik's RadNumericUpDown as the custom channel rows use it: a TextBox holding a
// nullable number. Text that is blank or not a number gives a null Value; Up and Down keys step
// by SmallChange within Minimum and Maximum; ValueChanged reports old and new value; ContentText
// is the text shown.
using System;
using System.Globalization;
using System.Windows;
using System.Windows.Controls;
using System.Windows.Input;

namespace Telerik.Windows.Controls
{
    /// <summary>
    /// Telerik's control shows its own increase and decrease buttons; this stub is a plain text box
    /// with no buttons, so only the Up and Down keys step the value.
    /// </summary>
    public class RadNumericUpDown : TextBox
    {
        public static readonly DependencyProperty ValueProperty =
            DependencyProperty.Register(nameof(Value), typeof(double?), typeof(RadNumericUpDown),
                new FrameworkPropertyMetadata(null, FrameworkPropertyMetadataOptions.BindsTwoWayByDefault,
                    OnValuePropertyChanged));

        public static readonly DependencyProperty MinimumProperty =
            DependencyProperty.Register(nameof(Minimum), typeof(double), typeof(RadNumericUpDown),
                new PropertyMetadata(double.MinValue));

        public static readonly DependencyProperty MaximumProperty =
            DependencyProperty.Register(nameof(Maximum), typeof(double), typeof(RadNumericUpDown),
                new PropertyMetadata(double.MaxValue));

        public static readonly DependencyProperty SmallChangeProperty =
            DependencyProperty.Register(nameof(SmallChange), typeof(double), typeof(RadNumericUpDown),
                new PropertyMetadata(1.0));

        private bool syncing;

        public event EventHandler<RadRangeBaseValueChangedEventArgs> ValueChanged;

        public double? Value
        {
            get => (double?)GetValue(ValueProperty);
            set => SetValue(ValueProperty, value);
        }

        public double Minimum
        {
            get => (double)GetValue(MinimumProperty);
            set => SetValue(MinimumProperty, value);
        }

        public double Maximum
        {
            get => (double)GetValue(MaximumProperty);
            set => SetValue(MaximumProperty, value);
        }

        public double SmallChange
        {
            get => (double)GetValue(SmallChangeProperty);
            set => SetValue(SmallChangeProperty, value);
        }

        public string ContentText => Text;

        protected override void OnTextChanged(TextChangedEventArgs e)
        {
            base.OnTextChanged(e);
            if (syncing)
            {
                return;
            }

            syncing = true;
            Value = double.TryParse(Text, NumberStyles.Float, CultureInfo.CurrentCulture, out var number)
                ? Math.Min(Maximum, Math.Max(Minimum, number))
                : (double?)null;
            syncing = false;
        }

        protected override void OnPreviewKeyDown(KeyEventArgs e)
        {
            base.OnPreviewKeyDown(e);
            if (e.Key == Key.Up || e.Key == Key.Down)
            {
                var step = e.Key == Key.Up ? SmallChange : -SmallChange;
                Value = Math.Min(Maximum, Math.Max(Minimum, (Value ?? 0.0) + step));
                e.Handled = true;
            }
        }

        private static void OnValuePropertyChanged(DependencyObject d, DependencyPropertyChangedEventArgs e)
        {
            var upDown = (RadNumericUpDown)d;
            if (!upDown.syncing)
            {
                upDown.syncing = true;
                upDown.Text = ((double?)e.NewValue)?.ToString(CultureInfo.CurrentCulture) ?? string.Empty;
                upDown.syncing = false;
            }

            upDown.ValueChanged?.Invoke(upDown,
                new RadRangeBaseValueChangedEventArgs((double?)e.OldValue, (double?)e.NewValue));
        }
    }

    public class RadRangeBaseValueChangedEventArgs : RadRoutedEventArgs
    {
        public RadRangeBaseValueChangedEventArgs(double? oldValue, double? newValue)
        {
            OldValue = oldValue;
            NewValue = newValue;
        }

        public double? OldValue { get; }

        public double? NewValue { get; }
    }
}
