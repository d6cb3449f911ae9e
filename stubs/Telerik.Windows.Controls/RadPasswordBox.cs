// Stands in for Telerik's RadPasswordBox. WPF's PasswordBox is sealed, so this control holds one
// and passes Password, MaxLength, Clear, Focus and PasswordChanged through; WatermarkContent shows
// while no password is entered.
using System.Windows;
using System.Windows.Controls;

namespace Telerik.Windows.Controls.Primitives
{
    public class RadPasswordBox : ContentControl
    {
        public static readonly RoutedEvent PasswordChangedEvent =
            EventManager.RegisterRoutedEvent(nameof(PasswordChanged), RoutingStrategy.Bubble,
                typeof(RoutedEventHandler), typeof(RadPasswordBox));

        public static readonly DependencyProperty WatermarkContentProperty =
            DependencyProperty.Register(nameof(WatermarkContent), typeof(object), typeof(RadPasswordBox),
                new PropertyMetadata(null, (d, e) => ((RadPasswordBox)d).UpdateWatermark()));

        private readonly PasswordBox box = new PasswordBox();

        public RadPasswordBox()
        {
            Focusable = false;
            IsTabStop = false;
            Content = box;
            box.PasswordChanged += (sender, e) =>
            {
                // The inner box's event is replaced by this control's, raised with it as source.
                e.Handled = true;
                UpdateWatermark();
                RaiseEvent(new RoutedEventArgs(PasswordChangedEvent, this));
            };
            Loaded += (sender, e) => UpdateWatermark();
        }

        public event RoutedEventHandler PasswordChanged
        {
            add => AddHandler(PasswordChangedEvent, value);
            remove => RemoveHandler(PasswordChangedEvent, value);
        }

        public string Password
        {
            get => box.Password;
            set => box.Password = value;
        }

        public int MaxLength
        {
            get => box.MaxLength;
            set => box.MaxLength = value;
        }

        public object WatermarkContent
        {
            get => GetValue(WatermarkContentProperty);
            set => SetValue(WatermarkContentProperty, value);
        }

        public void Clear()
        {
            box.Clear();
        }

        public new bool Focus()
        {
            return box.Focus();
        }

        private void UpdateWatermark()
        {
            WatermarkAdorner.Update(box, WatermarkContent, box.Password.Length == 0);
        }
    }
}
