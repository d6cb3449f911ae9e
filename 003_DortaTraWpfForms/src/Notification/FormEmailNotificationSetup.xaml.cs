/*
 * Dialog for editing the email (SMTP) settings of a ConfigNotification, which it changes in place
 * and marks accepted through ResultOK. The window is its own DataContext, and its setters raise
 * PropertyChanged for the bound controls. The password and user name live in controls and are
 * copied into the config by SetConfigNotificationValues before a server test or test email, and
 * when OK is pressed. Test server sets Busy, runs an async check that can be cancelled through a
 * token source kept in a field, and clears Busy when the check ends. Validation runs in a fixed
 * order, and each check is delegated to EmailNotificationChecks.
 */
using System;
using System.ComponentModel;
using System.Linq;
using System.Runtime.CompilerServices;
using System.Text.RegularExpressions;
using System.Threading;
using System.Threading.Tasks;
using System.Windows;
using System.Windows.Controls;
using System.Windows.Input;

using AegisImplicitMail;

using DortaTra.Notification.Clients;

using Telerik.Windows.Controls;
using Telerik.Windows.Controls.Primitives;

using Security;

using DortaTra.Core.Notification;
using DortaTra.WpfForms.Extensions;
using QuaveTix.Helpers;

namespace DortaTra.WpfForms.Notification
{
   /// <summary>
   /// Interaction logic for FormEmailNotificationSetup.xaml
   /// </summary>
   public partial class FormEmailNotificationSetup : RadWindow, INotifyPropertyChanged
   {
      /// <summary>
      /// The config being edited; it is the caller's own object unless null was passed, so changes
      /// land directly in it.
      /// </summary>
      private ConfigNotification configNotification;
      /// <summary>
      /// A new source is created for each server test and kept so that OnCancel can cancel the test
      /// still running.
      /// </summary>
      private CancellationTokenSource emailTestCancellationTokenSource;
      private bool busy;
      
      /// <summary>
      /// Caption shown while Busy, kept as "Testing " followed by the host name.
      /// </summary>
      private string busyContent;
      /// <summary>
      /// Tells the caller whether the dialog closed through OK (true) or Cancel (false).
      /// </summary>
      private bool resultOK;
      /// <summary>Initializes a new instance of the <see cref="FormEmailNotificationSetup"/> class.</summary>
      /// <param name="configNotification">The configNotification.</param>
      public FormEmailNotificationSetup(ConfigNotification configNotification)
      {
         // A null argument is replaced with a fresh config so every later member can read
         // ConfigNotification without null checks.
         ConfigNotification = configNotification ?? new ConfigNotification();
         SetServerAuthenticationRequired();
         DataContext = this;
         InitializeComponent();
         // Runs after InitializeComponent because Load writes to EmailPasswordBox, which exists
         // only once the XAML has loaded.
         Load();
      }

      #region properties

      /// <summary>Gets or sets a value indicating whether [authenticate].</summary>
      public bool Authenticate
      {
         // Has no backing field: the flag is stored in the config itself, so replacing
         // ConfigNotification changes this value too.
         get => ConfigNotification.AuthenticationRequired;
         set
         {
            // Equal values return early so no PropertyChanged is raised for a non-change.
            if ( Authenticate == value )
            {
               return;
            }
            ConfigNotification.AuthenticationRequired = value;
            OnPropertyChanged();
         }
      }

      /// <summary>Gets or sets a value indicating whether this <see cref="FormEmailNotificationSetup"/> is busy.</summary>
      /// <value><c>true</c> if busy; otherwise, <c>false</c>.</value>
      public bool Busy
      {
         get => busy;
         set
         {
            if ( busy == value )
            {
               return;
            }
            busy = value;
            OnPropertyChanged();
         }
      }

      /// <summary>Gets or sets the busy content.</summary>
      /// <value>The busy content.</value>
      public string BusyContent
      {
         get => busyContent;
         set
         {
            if ( string.Equals(busyContent, value, StringComparison.Ordinal) )
            {
               return;
            }
            busyContent = value;
            OnPropertyChanged();
         }
      }

      /// <summary>Gets or sets the notification configuration.</summary>
      /// <value>The notification configuration.</value>
      public ConfigNotification ConfigNotification
      {
         get => configNotification;
         set
         {
            // Skips re-assigning and notifying when the same config (by Equals) is set again.
            if ( Equals(configNotification, value) )
            {
               return;
            }
            configNotification = value;
            // Authenticate is read from the config, so bindings to it must refresh when the config
            // object is swapped.
            OnPropertyChanged(nameof(Authenticate));
            OnPropertyChanged(nameof(ConfigNotification));
         }
      }

      /// <summary>Gets a value indicating whether [result ok].</summary>
      public bool ResultOK
      {
         get => resultOK;
         set
         {
            if ( resultOK == value )
            {
               return;
            }
            resultOK = value;
            OnPropertyChanged();
         }
      }


      /// <summary>Gets the ssl modes.</summary>
      /// <value>The ssl modes.</value>
      public System.Collections.Generic.IList<SslMode> SslModes => Enum.GetValues(typeof(SslMode))
                                    .Cast<SslMode>()
                                    .ToList();

      #endregion

      #region Events

      /// <summary>Occurs when a property value changes.</summary>
      public event PropertyChangedEventHandler PropertyChanged;

      #endregion

      #region methods

      private void Load()
      {
         // PasswordBox.Password is not a dependency property and cannot be bound, so the stored
         // password is copied in by code.
         EmailPasswordBox.Password = ConfigNotification.EmailPassword;
         BusyContent = "Testing " + ConfigNotification.HostName;
      }

      private void OnCancel(object sender, RoutedEventArgs e)
      {
         if ( Busy )
         {
            // Cancels the running server test; TestServer then sees IsCancellationRequested and
            // shows no error for a non-success result.
            emailTestCancellationTokenSource.Cancel(true);
         }
         ResultOK = false;
         Close();
      }

      /// <summary>
      /// Validation comes first, so an invalid form leaves the window open with the failing control
      /// focused.
      /// </summary>
      private void OnOKClick(object sender, RoutedEventArgs e)
      {
         if ( !ValidFormValues() )
         {
            return;
         }

         SetConfigNotificationValues();
         // Unlike SetConfigNotificationValues, these two copies happen even when Authenticate is
         // false, so the stored password and user always follow the form fields on OK.
         ConfigNotification.EmailPassword = EmailPasswordBox.Password;
         ConfigNotification.User = UserNameText.Text;

         ResultOK = true;
         Close();
      }

      private void OnPreviewKeyDown(object sender, KeyEventArgs e)
      {
         // Handling the event rejects the Space key; the other keys pass through to the text
         // filter below.
         e.Handled = e.Key == Key.Space;
      }

      private void OnPreviewTextInput(object sender, TextCompositionEventArgs e)
      {
         // Handled input is rejected, so only text containing a digit gets through: "7" passes and
         // "a" does not. The pattern is unanchored, so a composition such as "a1" would also pass.
         e.Handled = !Regex.IsMatch(e.Text, "[0-9]");
      }

      private async void OnTestServer(object sender, RoutedEventArgs e)
      {
         if ( !ValidFormValues() )
         {
            return;
         }

         // Busy is raised before the test starts; TestServer clears it on both its success and
         // error paths.
         Busy = true;
         await TestServer().ConfigureAwait(false);
      }

      private void PromptErrorMessage(string message)
      {
         MessageBox.Show(message, "Error", MessageBoxButton.OK, MessageBoxImage.Hand);
      }

      /// <summary>
      /// Checks only the sender address, not the full form. It then asks for a recipient in a modal
      /// dialog and sends one test message, showing any exception's message in an error box.
      /// </summary>
      private async void SendTestEmail(object sender, RoutedEventArgs e)
      {
         try
         {
            SetConfigNotificationValues();
            var testRecipient = string.Empty;
            if ( !EmailAddressTextBox.Text.IsValidEmail() )
            {
               PromptErrorMessage("Please Enter a valid senders email address");
               EmailAddressTextBox.Focus();
               return;
            }
            testRecipient = FormNotificationRecipient.EmailRecipientDialog.GetEmailRecipient(this);
            // The recipient dialog returns an empty string when cancelled or after an invalid
            // entry, and in that case nothing is sent.
            if ( testRecipient != string.Empty )
            {
               // A ConfigUser is built just for this send: admin authority, UserID 1, and the
               // chosen recipient's address.
               await EmailClient.SendTestEmail(EmailAddressTextBox.Text, ConfigNotification, new ConfigUser
                                                                                   {
                                                                                      Authority = new UserAuthority(UserAuthorityID.Admin),
                                                                                      UserID = 1,
                                                                                      EmailAddress = testRecipient
                                                                                   });
               MessageBox.Show("A test email was sent to "+testRecipient+"\nCheck your email and verify", "Check your email", MessageBoxButton.OK, MessageBoxImage.Asterisk);
            }
         }
         catch ( Exception x )
         {
            PromptErrorMessage(x.Message);
         }
      }

      /// <summary>
      /// Copies the authentication controls into the config. The combo's SelectedValue is unboxed
      /// as an AuthenticationType, and the user and password are taken from their controls.
      /// </summary>
      private void SetConfigNotificationValues()
      {
         if ( Authenticate )
         {
            ConfigNotification.AuthenticationType = (AuthenticationType)AuthenticationTypeBox.SelectedValue;
            ConfigNotification.EmailPassword = EmailPasswordBox.Password;
            ConfigNotification.User = UserNameText.Text;
         }
         else
         {
            // With authentication off, only the type is reset to None; any stored user and
            // password are left as they are here.
            ConfigNotification.AuthenticationType = AuthenticationType.None;
         }
      }
      private void SetServerAuthenticationRequired()
      {
         Authenticate = ConfigNotification.AuthenticationRequired;
      }

      /// <summary>
      /// A non-cancelled test always ends with a message box, either "Success!" or the returned
      /// error text.
      /// </summary>
      private async Task<bool> TestServer()
      {
         try
         {
            SetConfigNotificationValues();
            // A fresh source per test means that cancelling one test has no effect on the next.
            emailTestCancellationTokenSource = new CancellationTokenSource();
            var sendEmailResult = await EmailClient.TestServer(ConfigNotification, emailTestCancellationTokenSource.Token).ConfigureAwait(false);
            Busy = false;
            // The client reports success as the exact string "Success"; any other string is
            // treated as an error message.
            if ( sendEmailResult == "Success" )
            {
               MessageBox.Show("Success!", "Test Server");
            }
            else if ( !emailTestCancellationTokenSource.IsCancellationRequested )
            {
               PromptErrorMessage(sendEmailResult);
            }
         }
         catch ( Exception x )
         {
            Busy = false;
            PromptErrorMessage(x.Message);
         }
         return true;
      }

      /// <summary>
      /// Checks run in this order and stop at the first failure, showing one message and focusing
      /// that control. For example, an empty host plus a bad email reports only "Invalid host
      /// name". Host and email are read from the config, while port, timeout, user and password are
      /// read from the controls.
      /// </summary>
      private bool ValidFormValues()
      {
         if ( !ValidHost() )
         {
            PromptErrorMessage("Invalid host name");
            HostNameTextBox.Focus();
            return false;
         }
         if ( !IsValidEmail() )
         {
            PromptErrorMessage("Invalid email address");
            EmailAddressTextBox.Focus();
            return false;
         }
         if ( !ValidPort() )
         {
            PromptErrorMessage("Invalid port number");
            PortNumberTextBox.Focus();
            return false;
         }
         if ( !ValidTimeout() )
         {
            PromptErrorMessage("Invalid Timeout");
            TimeoutText.Focus();
            return false;
         }
         if ( !ValidUserName() )
         {
            PromptErrorMessage("User name is required if not using Default Credentials");
            UserNameText.Focus();
            return false;
         }
         if ( !ValidPassword() )
         {
            PromptErrorMessage("Password cannot be empty if the server requires authentication.");
            EmailPasswordBox.Focus();
            return false;
         }
         if ( !ValidPasswordLength() )
         {
            PromptErrorMessage("Email password is too Long");
            EmailPasswordBox.Focus();
            return false;
         }
         return true;
      }

      private bool ValidUserName()
      {
         return EmailNotificationChecks.ValidUserName(Authenticate, UserNameText.Text);
      }

      private bool ValidPassword()
      {
         return EmailNotificationChecks.ValidPassword(Authenticate, EmailPasswordBox.Password);
      }

      private bool ValidPasswordLength()
      {
         return EmailNotificationChecks.ValidPasswordLength(Authenticate, EmailPasswordBox.Password);
      }

      private bool ValidPort()
      {
         // Both the config and the raw text are passed, so the check sees the value as typed and
         // not only the bound one.
         return EmailNotificationChecks.ValidPort(ConfigNotification, PortNumberTextBox.Text);
      }

      private bool ValidTimeout()
      {
         return EmailNotificationChecks.ValidTimeout(ConfigNotification, TimeoutText.Text);
      }

      private bool ValidHost()
      {
         return EmailNotificationChecks.ValidHost(ConfigNotification);
      }

      /// <summary>Determines whether the configured email address is valid.</summary>
      /// <returns><c>true</c> if the configured email address is valid; otherwise, <c>false</c>.</returns>
      private bool IsValidEmail()
      {
         // Reads the bound config address, whereas SendTestEmail checks the text box directly.
         return ConfigNotification.EmailAddress.IsValidEmail();
      }

      private void AuthenticationRequiredChkBx_CheckChanged(object sender, RoutedEventArgs e)
      {
         var checkBox = sender as CheckBox;
         if ( checkBox == null )
         {
            return;
         }

         // IsChecked is a bool?, and the comparison with the constant true is lifted. A null
         // (indeterminate) state therefore compares false and takes the clearing branch.
         var isChecked = checkBox.IsChecked;
         const bool isEnabled = true;
         if ( isChecked == isEnabled )
         {
            // An integer value of -1 is replaced with Login when authentication is switched on;
            // any other existing type is kept.
            ConfigNotification.AuthenticationType = (int)ConfigNotification.AuthenticationType == -1 ? AuthenticationType.Login : ConfigNotification.AuthenticationType;
         }
         else
         {
            ConfigNotification.AuthenticationType = AuthenticationType.None;
            ConfigNotification.User = "";
            ConfigNotification.EmailPassword = "";
            // The PasswordBox is cleared as well, since it is not bound and would otherwise keep
            // showing the old password.
            EmailPasswordBox.Clear();
         }
      }

      private void AdvancedModeChkBx_CheckChanged(object sender, RoutedEventArgs e)
      {
      }

      private void ProtocolBox_SelectionChanged(object sender, SelectionChangedEventArgs e)
      {
         // Acts only on a one-for-one replacement, so the first selection (nothing removed) never
         // changes the port.
         if ( (!(sender is RadComboBox)) ||
              e.AddedItems.Count != 1 || e.RemovedItems.Count != 1 )
         {
            return;
         }

         // The list holds the SslMode values themselves.
         var previousValue = e.RemovedItems[0];
         var newValue = e.AddedItems[0];
         if ( previousValue == null )
         {
            return;
         }

         // EmailNotificationChecks.PortForProtocol works out the port from the old mode, the new
         // mode and the current port, and its result overwrites PortNumber.
         ConfigNotification.PortNumber = EmailNotificationChecks.PortForProtocol(previousValue, newValue, ConfigNotification.PortNumber);
      }

      private void HostNameTextBox_TextChanged(object sender, TextChangedEventArgs e)
      {
         // Keeps the busy caption in step with the host name on every edit.
         BusyContent = "Testing " + ConfigNotification.HostName;
      }

      #endregion methods

      #region private methods

      protected void OnPropertyChanged(PropertyChangedEventArgs eventArgs)
      {
         PropertyChanged?.Invoke(this, eventArgs);
      }

      /// <summary>
      /// CallerMemberName fills in the caller's name, so the Busy setter, for example, raises
      /// PropertyChanged("Busy") without passing it.
      /// </summary>
      private void OnPropertyChanged([CallerMemberName] string propertyName = null)
      {
         OnPropertyChanged(new PropertyChangedEventArgs(propertyName));
      }

      #endregion private methods
   }
}
