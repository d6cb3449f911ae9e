// Stands in for Telerik's RadBusyIndicator: shows its content and, while IsBusy, lays over it a
// shaded panel with BusyContent and a progress bar (indeterminate while IsIndeterminate).
using System.Windows;
using System.Windows.Controls;
using System.Windows.Data;
using System.Windows.Media;

namespace Telerik.Windows.Controls
{
    public class RadBusyIndicator : ContentControl
    {
        public static readonly DependencyProperty IsBusyProperty =
            DependencyProperty.Register(nameof(IsBusy), typeof(bool), typeof(RadBusyIndicator),
                new PropertyMetadata(false));

        public static readonly DependencyProperty IsIndeterminateProperty =
            DependencyProperty.Register(nameof(IsIndeterminate), typeof(bool), typeof(RadBusyIndicator),
                new PropertyMetadata(true));

        public static readonly DependencyProperty BusyContentProperty =
            DependencyProperty.Register(nameof(BusyContent), typeof(object), typeof(RadBusyIndicator),
                new PropertyMetadata("Loading..."));

        public RadBusyIndicator()
        {
            Template = CreateTemplate();
        }

        public bool IsBusy
        {
            get => (bool)GetValue(IsBusyProperty);
            set => SetValue(IsBusyProperty, value);
        }

        public bool IsIndeterminate
        {
            get => (bool)GetValue(IsIndeterminateProperty);
            set => SetValue(IsIndeterminateProperty, value);
        }

        public object BusyContent
        {
            get => GetValue(BusyContentProperty);
            set => SetValue(BusyContentProperty, value);
        }

        private static ControlTemplate CreateTemplate()
        {
            var busyText = new FrameworkElementFactory(typeof(ContentPresenter));
            busyText.SetBinding(ContentPresenter.ContentProperty, TemplatedParent(nameof(BusyContent)));
            busyText.SetValue(FrameworkElement.HorizontalAlignmentProperty, HorizontalAlignment.Center);

            var bar = new FrameworkElementFactory(typeof(ProgressBar));
            bar.SetBinding(ProgressBar.IsIndeterminateProperty, TemplatedParent(nameof(IsIndeterminate)));
            bar.SetValue(FrameworkElement.WidthProperty, 150.0);
            bar.SetValue(FrameworkElement.HeightProperty, 12.0);
            bar.SetValue(FrameworkElement.MarginProperty, new Thickness(0, 6, 0, 0));

            var panel = new FrameworkElementFactory(typeof(StackPanel));
            panel.SetValue(FrameworkElement.HorizontalAlignmentProperty, HorizontalAlignment.Center);
            panel.SetValue(FrameworkElement.VerticalAlignmentProperty, VerticalAlignment.Center);
            panel.AppendChild(busyText);
            panel.AppendChild(bar);

            var overlay = new FrameworkElementFactory(typeof(Border));
            overlay.SetValue(Border.BackgroundProperty, new SolidColorBrush(Color.FromArgb(0xA0, 0xFF, 0xFF, 0xFF)));
            var visible = TemplatedParent(nameof(IsBusy));
            visible.Converter = new BooleanToVisibilityConverter();
            // The overlay appears as soon as IsBusy turns true; Telerik's indicator first waits
            // for its DisplayAfter delay, which this stub does not have.
            overlay.SetBinding(UIElement.VisibilityProperty, visible);
            overlay.AppendChild(panel);

            var grid = new FrameworkElementFactory(typeof(Grid));
            grid.AppendChild(new FrameworkElementFactory(typeof(ContentPresenter)));
            grid.AppendChild(overlay);

            return new ControlTemplate(typeof(RadBusyIndicator)) { VisualTree = grid };
        }

        private static Binding TemplatedParent(string path)
        {
            return new Binding(path) { RelativeSource = RelativeSource.TemplatedParent };
        }
    }
}
