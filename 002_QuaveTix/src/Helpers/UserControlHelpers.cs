/*
 * When the control sits inside a Window, shows a communication error message and closes that
 * window; otherwise it does nothing.
 */
using System.Windows;
using System.Windows.Controls;
using Telerik.Windows.Controls;

namespace QuaveTix.Helpers
{
    internal static class UserControlHelpers
    {
        public static void ErrorAndClose(this UserControl str)
        {
            var parent = str.ParentOfType<Window>();
            if(parent != null)
            {
                MessageBox.Show("Error communicating with instrument please try again.");
                parent.Close();
            }
        }
    }
}
