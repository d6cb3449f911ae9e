// Stands in for Telerik's RadWindow. The Telerik window is a control shown inside a host Window
// that exists only once it is shown; here the RadWindow is a Window and is its own host:
// HostCreated fires (once) just before the first Show or ShowDialog, with HostWindow = this, so
// callers can give the host an owner. Header is the window title, Icon takes an Image as the
// callers pass it.
using System;
using System.Windows;
using System.Windows.Controls;
using System.Windows.Media;

namespace Telerik.Windows.Controls
{
    public class RadWindow : Window
    {
        public static readonly DependencyProperty HeaderProperty =
            DependencyProperty.Register(nameof(Header), typeof(object), typeof(RadWindow),
                new PropertyMetadata(null, OnHeaderChanged));

        public static readonly new DependencyProperty IconProperty =
            DependencyProperty.Register(nameof(Icon), typeof(object), typeof(RadWindow),
                new PropertyMetadata(null, OnIconChanged));

        private bool hostCreated;

        public event EventHandler<HostWindowCreatedEventArgs> HostCreated;

        public object Header
        {
            get => GetValue(HeaderProperty);
            set => SetValue(HeaderProperty, value);
        }

        public new object Icon
        {
            get => GetValue(IconProperty);
            set => SetValue(IconProperty, value);
        }

        /// <summary>
        /// The window that hosts this one: itself, once shown.
        /// </summary>
        public Window HostWindow => hostCreated ? this : null;

        public new void Show()
        {
            CreateHost();
            base.Show();
        }

        public new bool? ShowDialog()
        {
            CreateHost();
            return base.ShowDialog();
        }

        /// <summary>
        /// Like the Telerik window, sizes to its content in each direction the XAML or code left
        /// without a size.
        /// </summary>
        protected override void OnInitialized(EventArgs e)
        {
            base.OnInitialized(e);
            var noWidth = ReadLocalValue(WidthProperty) == DependencyProperty.UnsetValue;
            var noHeight = ReadLocalValue(HeightProperty) == DependencyProperty.UnsetValue;
            if (noWidth && noHeight)
            {
                SizeToContent = SizeToContent.WidthAndHeight;
            }
            else if (noWidth)
            {
                SizeToContent = SizeToContent.Width;
            }
            else if (noHeight)
            {
                SizeToContent = SizeToContent.Height;
            }
        }

        private void CreateHost()
        {
            if (hostCreated)
            {
                return;
            }

            hostCreated = true;
            HostCreated?.Invoke(this, new HostWindowCreatedEventArgs(this));
        }

        private static void OnHeaderChanged(DependencyObject d, DependencyPropertyChangedEventArgs e)
        {
            ((Window)d).Title = e.NewValue?.ToString() ?? string.Empty;
        }

        private static void OnIconChanged(DependencyObject d, DependencyPropertyChangedEventArgs e)
        {
            ((Window)d).Icon = (e.NewValue as Image)?.Source ?? e.NewValue as ImageSource;
        }
    }

    public class HostWindowCreatedEventArgs : EventArgs
    {
        public HostWindowCreatedEventArgs(Window hostWindow)
        {
            HostWindow = hostWindow;
        }

        public Window HostWindow { get; }
    }
}
