/*
 * A modal dialog window that shows a title and message, where clicking its button sets Result to
 * OK and closes the window.
 */
using System.Windows;
using System.Windows.Controls;

namespace QuaveTix.Helpers
{
    /// <summary>
    /// Interaction logic for RadDialog.xaml
    /// </summary>
    public partial class RadDialog 
    {
        public RadDialog(string title, string message)
        {
            InitializeComponent();
            Message.Text = message;
            Header = title;
        }

        private void ButtonBase_OnClick(object sender, RoutedEventArgs e)
        {
            Result = MessageBoxResult.OK;
            Close();
        }

        public MessageBoxResult Result { get; set; }

        /// <summary>
        /// Blocks until the dialog closes; Result stays MessageBoxResult.None unless the button
        /// handler set OK.
        /// </summary>
        internal static object Show(UserControl parent, string message, string header, MessageBoxButton yesNo,
            MessageBoxImage information)
        {
            var dialog = new RadDialog(header, message);
            dialog.ShowDialogWithParent(parent);
            return dialog.Result;
        }
    }
}
