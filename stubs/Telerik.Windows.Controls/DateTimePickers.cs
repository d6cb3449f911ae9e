// Stands in for Telerik's RadDateTimePicker and RadTimeSpanPicker.
// RadDateTimePicker is a DatePicker whose SelectedValue keeps the time of day as well as the date
// (a date picked in the calendar keeps the previous time); SelectionChanged reports each change of
// SelectedValue. RadTimeSpanPicker is a TextBox holding a nullable TimeSpan: text that does not
// parse gives null; ValueChanged reports the change.
using System;
using System.Globalization;
using System.Windows;
using System.Windows.Controls;
using System.Windows.Input;

namespace Telerik.Windows.Controls
{
    public class RadDateTimePicker : DatePicker
    {
        public static readonly RoutedEvent SelectionChangedEvent =
            EventManager.RegisterRoutedEvent(nameof(SelectionChanged), RoutingStrategy.Bubble,
                typeof(SelectionChangedEventHandler), typeof(RadDateTimePicker));

        public static readonly DependencyProperty SelectedValueProperty =
            DependencyProperty.Register(nameof(SelectedValue), typeof(DateTime?), typeof(RadDateTimePicker),
                new FrameworkPropertyMetadata(null, FrameworkPropertyMetadataOptions.BindsTwoWayByDefault,
                    OnSelectedValueChanged));

        private bool syncing;

        public event SelectionChangedEventHandler SelectionChanged
        {
            add => AddHandler(SelectionChangedEvent, value);
            remove => RemoveHandler(SelectionChangedEvent, value);
        }

        public DateTime? SelectedValue
        {
            get => (DateTime?)GetValue(SelectedValueProperty);
            set => SetValue(SelectedValueProperty, value);
        }

        protected override void OnSelectedDateChanged(SelectionChangedEventArgs e)
        {
            base.OnSelectedDateChanged(e);
            if (syncing)
            {
                return;
            }

            syncing = true;
            // Only WPF's calendar is offered, so a picked date keeps the old time of day and the
            // time changes only through SelectedValue; Telerik's picker also has a clock view for
            // choosing the time.
            SelectedValue = SelectedDate?.Date + (SelectedValue?.TimeOfDay ?? TimeSpan.Zero);
            syncing = false;
        }

        private static void OnSelectedValueChanged(DependencyObject d, DependencyPropertyChangedEventArgs e)
        {
            var picker = (RadDateTimePicker)d;
            if (!picker.syncing)
            {
                picker.syncing = true;
                picker.SelectedDate = ((DateTime?)e.NewValue)?.Date;
                picker.syncing = false;
            }

            picker.RaiseEvent(new SelectionChangedEventArgs(SelectionChangedEvent,
                e.OldValue == null ? new object[0] : new[] { e.OldValue },
                e.NewValue == null ? new object[0] : new[] { e.NewValue }));
        }
    }

    public class RadTimeSpanPicker : TextBox
    {
        public static readonly DependencyProperty ValueProperty =
            DependencyProperty.Register(nameof(Value), typeof(TimeSpan?), typeof(RadTimeSpanPicker),
                new FrameworkPropertyMetadata(null, FrameworkPropertyMetadataOptions.BindsTwoWayByDefault,
                    OnValuePropertyChanged));

        private bool syncing;

        public event EventHandler<TimeSpanPicker.ValueChangedEventArgs> ValueChanged;

        public TimeSpan? Value
        {
            get => (TimeSpan?)GetValue(ValueProperty);
            set => SetValue(ValueProperty, value);
        }

        /// <summary>
        /// The typed text becomes the value when the box loses focus or Enter is pressed.
        /// </summary>
        protected override void OnLostKeyboardFocus(KeyboardFocusChangedEventArgs e)
        {
            base.OnLostKeyboardFocus(e);
            ParseText();
        }

        protected override void OnKeyDown(KeyEventArgs e)
        {
            base.OnKeyDown(e);
            if (e.Key == Key.Enter)
            {
                ParseText();
            }
        }

        private void ParseText()
        {
            syncing = true;
            // This stub is a plain text box read with TimeSpan.TryParse; Telerik's
            // RadTimeSpanPicker picks its value from a drop-down of time span parts.
            Value = TimeSpan.TryParse(Text, CultureInfo.CurrentCulture, out var value) ? value : (TimeSpan?)null;
            syncing = false;
        }

        private static void OnValuePropertyChanged(DependencyObject d, DependencyPropertyChangedEventArgs e)
        {
            var picker = (RadTimeSpanPicker)d;
            if (!picker.syncing)
            {
                picker.Text = ((TimeSpan?)e.NewValue)?.ToString() ?? string.Empty;
            }

            picker.ValueChanged?.Invoke(picker,
                new TimeSpanPicker.ValueChangedEventArgs((TimeSpan?)e.OldValue, (TimeSpan?)e.NewValue));
        }
    }
}

namespace Telerik.Windows.Controls.TimeSpanPicker
{
    public class ValueChangedEventArgs : RadRoutedEventArgs
    {
        public ValueChangedEventArgs(TimeSpan? oldValue, TimeSpan? newValue)
        {
            OldValue = oldValue;
            NewValue = newValue;
        }

        public TimeSpan? OldValue { get; }

        public TimeSpan? NewValue { get; }
    }
}
