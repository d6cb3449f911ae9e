/*
 * Modal dialog that asks for one recipient address and hands it back through a static field.
 * GetEmailRecipient shows the window, and the OK and Cancel handlers set the field before it
 * closes.
 */
using System.Windows;

using QuaveTix.Helpers;
using DortaTra.WpfForms.Extensions;

using Telerik.Windows.Controls;

namespace DortaTra.WpfForms.Notification
{
   /// <summary>Interaction logic for FormNotificationRecipient.xaml</summary>
   public partial class FormNotificationRecipient : RadWindow
   {
      /// <summary>
      /// Static, so the result outlives the closed window; OK with a valid address sets it, and
      /// Cancel or an invalid address resets it to empty.
      /// </summary>
      private static string recipientEmail = string.Empty;

      private FormNotificationRecipient()
      {
         InitializeComponent();
      }

      internal static class EmailRecipientDialog
      {
         public static string GetEmailRecipient(RadWindow parentWindow)
         {
            // ShowDialogWithParent blocks until the window closes, so the field already holds the
            // result when it is returned.
            new FormNotificationRecipient { Owner = parentWindow, WindowStartupLocation = WindowStartupLocation.CenterOwner }.ShowDialogWithParent(parentWindow);
            return recipientEmail;
         }
      }

      private void CancelClick(object sender, System.EventArgs evt)
      {
         recipientEmail = string.Empty;
         Close();
      }

      private void OkClick(object sender, System.EventArgs evt)
      {
         recipientEmail = RecipientTextBox.Text;
         // An invalid address clears the result and returns without Close, so the dialog stays
         // open for another try.
         if ( !recipientEmail.IsValidEmail() )
         {
            MessageBox.Show("Please enter a valid email address", "Invalid Email", MessageBoxButton.OK, MessageBoxImage.Hand);
            recipientEmail = string.Empty;
            return;
         }
         Close();
      }
   }
}
