/*
 * Dialog for the SMS settings of a ConfigNotification: account SID, auth token and assigned phone
 * number. The window binds to itself, and OK closes it with ResultOK true only after all three
 * checks pass; Cancel closes it with false.
 */
using System.Windows;
using System.Windows.Input;
using System.Text.RegularExpressions;
using Telerik.Windows.Controls;
using DortaTra.Core.Notification;

namespace DortaTra.WpfForms.Notification
{
   /// <summary>Interaction logic for FormSmsNotification.xaml</summary>
   public partial class FormSmsNotification : RadWindow
   {
      private ConfigNotification configNotification;
      /// <summary>Initializes a new instance of the <see cref="FormSmsNotification"/> class.</summary>
      /// <param name="configNotification">The configuration sms.</param>
      public FormSmsNotification(ConfigNotification configNotification)
      {
         InitializeComponent();
         // A null argument is replaced with a fresh config so the OK checks can read its fields
         // directly.
         ConfigNotification = configNotification ?? new ConfigNotification();
         DataContext = this;
      }

      /// <summary>Gets or sets the configuration sms.</summary>
      /// <value>The configuration sms.</value>
      public ConfigNotification ConfigNotification
      {
         get => configNotification;
         set
         {
            // The setter raises no change notification, so a config swapped in after construction
            // will not refresh existing bindings.
            if ( configNotification != value )
            {
               configNotification = value;
            }
         }
      }

      #region properties

      /// <summary>Gets the result ok.</summary>
      /// <value>The result ok.</value>
      public bool ResultOK { get; set; }

      #endregion properties

      private void OnOKClick(object sender, RoutedEventArgs e)
      {
         // Checks run in order and stop at the first empty value, focusing the matching text box.
         if ( string.IsNullOrEmpty(ConfigNotification.AccountSid) )
         {
            PromptErrorMessage("Invalid Account SID");
            AccountSidTextBox.Focus();
            return;
         }
         if ( string.IsNullOrEmpty(ConfigNotification.AuthToken) )
         {
            PromptErrorMessage("Invalid auth token");
            AuthTokenTextBox.Focus();
            return;
         }
         // The number must be non-empty in the config and at least 10 characters in the text box;
         // for example, "555123456" (9 characters) is rejected.
         if ( string.IsNullOrEmpty(ConfigNotification.AssignedNumber) || AssignedPhoneNumberTextBox.Text.Length < 10)
         {
            PromptErrorMessage("Invalid phone number");
            AssignedPhoneNumberTextBox.Focus();
            return;
         }
         // ResultOK tells the caller to keep the edited values; the config was already changed in
         // place by the bindings.
         ResultOK = true;
         Close();
      }

      private void OnCancel(object sender, RoutedEventArgs e)
      {
         ResultOK = false;
         Close();
      }

      private void PromptErrorMessage(string message)
      {
         MessageBox.Show(message, "Error", MessageBoxButton.OK, MessageBoxImage.Hand);
      }

      private void OnPreviewTextInput(object sender, TextCompositionEventArgs e)
      {
         // Rejects typed text that contains no digit; because the pattern is unanchored, "a1"
         // would still pass.
         e.Handled = !Regex.IsMatch(e.Text, "[0-9]");
      }

      private void OnPreviewKeyDown(object sender, KeyEventArgs e)
      {
         // Handling the event blocks the Space key; all other keys go on to the text filter.
         e.Handled = e.Key == Key.Space;
      }
   }
}
