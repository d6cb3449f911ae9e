// Stands in for Telerik's RadMaskedTextInput as the Ethernet settings use it: a TextBox whose Value
// follows its text, raising ValueChanged on each change, with an error state (HasErrors,
// ErrorMessage) that the handler clears once the text is valid; an error draws a red border.
using System.Windows;
using System.Windows.Controls;
using System.Windows.Media;

namespace Telerik.Windows.Controls
{
    public class RadMaskedTextInput : TextBox
    {
        public static readonly RoutedEvent ValueChangedEvent =
            EventManager.RegisterRoutedEvent(nameof(ValueChanged), RoutingStrategy.Bubble,
                typeof(System.EventHandler<RadRoutedEventArgs>), typeof(RadMaskedTextInput));

        public static readonly DependencyProperty ValueProperty =
            DependencyProperty.Register(nameof(Value), typeof(string), typeof(RadMaskedTextInput),
                new FrameworkPropertyMetadata(null, FrameworkPropertyMetadataOptions.BindsTwoWayByDefault,
                    (d, e) => ((RadMaskedTextInput)d).OnValueChanged()));

        public static readonly DependencyProperty HasErrorsProperty =
            DependencyProperty.Register(nameof(HasErrors), typeof(bool), typeof(RadMaskedTextInput),
                new PropertyMetadata(false, (d, e) => ((RadMaskedTextInput)d).ShowError()));

        public static readonly DependencyProperty ErrorMessageProperty =
            DependencyProperty.Register(nameof(ErrorMessage), typeof(string), typeof(RadMaskedTextInput),
                new PropertyMetadata(null, (d, e) => ((RadMaskedTextInput)d).ShowError()));

        private Brush normalBorder;

        public event System.EventHandler<RadRoutedEventArgs> ValueChanged
        {
            add => AddHandler(ValueChangedEvent, value);
            remove => RemoveHandler(ValueChangedEvent, value);
        }

        public string Value
        {
            get => (string)GetValue(ValueProperty);
            set => SetValue(ValueProperty, value);
        }

        public bool HasErrors
        {
            get => (bool)GetValue(HasErrorsProperty);
            set => SetValue(HasErrorsProperty, value);
        }

        public string ErrorMessage
        {
            get => (string)GetValue(ErrorMessageProperty);
            set => SetValue(ErrorMessageProperty, value);
        }

        protected override void OnTextChanged(TextChangedEventArgs e)
        {
            base.OnTextChanged(e);
            // Value here is the raw text with no mask applied, whereas Telerik's masked input
            // formats and restricts what is typed by its Mask.
            Value = Text;
        }

        private void OnValueChanged()
        {
            if (Text != Value)
            {
                Text = Value ?? string.Empty;
            }

            RaiseEvent(new RadRoutedEventArgs(ValueChangedEvent, this));
        }

        private void ShowError()
        {
            if (normalBorder == null)
            {
                normalBorder = BorderBrush ?? Brushes.Gray;
            }

            BorderBrush = HasErrors ? Brushes.Red : normalBorder;
            ToolTip = HasErrors ? ErrorMessage : null;
        }
    }
}
