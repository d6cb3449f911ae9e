/*
 * Extension methods that show Telerik RadWindows inside WPF windows. One shows a window and sets
 * its host's taskbar entry, title and icon; the others make a dialog modal, owned by and centered
 * on the enclosing window.
 */
using System.Windows;
using System.Windows.Controls;
using Telerik.Windows.Controls;

namespace QuaveTix.Helpers
{
    public static class TelerikRadWindowExt
    {
        public static void ShowInTaskBar(this RadWindow radWindow)
        {
            radWindow.Show();
            // The host Window is looked up only after Show, since that is when the RadWindow is
            // placed in one.
            var parent = radWindow.ParentOfType<Window>();
            parent.ShowInTaskbar = true;
            parent.Title = radWindow.Header.ToString();
            // A missing icon leaves Icon null; an icon that is not an Image throws on the cast.
            parent.Icon = ((Image)radWindow.Icon)?.Source;
        }

        public static void ShowDialogWithParent(this RadWindow dialog, RadWindow parent)
        {
            ShowDialogWithParent(dialog, parent.ParentOfType<Window>());
        }

        public static void ShowDialogWithParent(this RadWindow dialog, UserControl parent)
        {
            ShowDialogWithParent(dialog, parent.ParentOfType<Window>());
        }

        private static void ShowDialogWithParent(RadWindow dialog, Window parent)
        {
            // The owner must be set before ShowDialog so CenterOwner has a window to center on;
            // ShowDialog then blocks until the dialog closes.
            dialog.Owner = parent;
            dialog.WindowStartupLocation = WindowStartupLocation.CenterOwner;
            dialog.ShowDialog();
        }
    }
}
