/*
 * Edits one UserViewModel that arrives as the DataContext, turning its validation on once the
 * window has loaded. The password boxes copy their text into the view model on each change, and
 * the account-type selection decides whether those boxes can be used. OK closes with a true
 * DialogResult only when the view model reports itself valid; Cancel closes without setting one.
 */
using System;
using System.Threading;
using System.Threading.Tasks;
using QuaveTix.ViewModels.Users;
using Telerik.Windows.Controls;
using System.Windows;
using QuaveTix.Controls;
using System.Windows.Controls;

namespace QuaveTix.Views.ApexConfigView.Users
{
    /// <summary>
    /// Interaction logic for UserWindow.xaml
    /// </summary>
    public partial class UserWindow : RadWindow
    {

        /// <summary>
        /// Evaluated on each read, e.g. a null User or an empty Username gives "New User".
        /// </summary>
        public string WindowTitle => !string.IsNullOrEmpty(User?.Username) ? "Edit User" : "New User";

        private int changeDelay = 750;
        private object typingDelay = 0;
        private readonly object typingDelayLock = new object();



        public UserWindow()
        {
            InitializeComponent();
            DataContextChanged += OnDataContextChanged;
            Loaded += UserWindow_Loaded;
        }

        void UserWindow_Loaded(object sender, RoutedEventArgs e)
        {
            if (User != null)
                User.EnableValidation = true;
        }

        void OnDataContextChanged(object sender, DependencyPropertyChangedEventArgs e)
        {
            // Anything that is not a UserViewModel becomes null here, so User is null too.
            DataContext = e.NewValue as UserViewModel;
            User = (UserViewModel)DataContext;
        }

        private UserViewModel User { get; set; }

        void CancelButton_OnClick(object sender, RoutedEventArgs e)
        {
            Close();
        }

        void OkButton_OnClick(object sender, RoutedEventArgs e)
        {
            // When invalid the window stays open and DialogResult is left unset.
            var valid = User.ViewIsValid;
            if (!valid)
                return;
            // The typed password reaches the user only here (an AD account has none).
            if (User.AccountType == "local")
                User.SetPassword(User.Password);
            DialogResult = valid;
            Close();
        }
        protected void PasswordChanged(object sender, RoutedEventArgs e)
        {
            User.Password = PasswordBox.Password;
            User.PasswordConfirmation = ConfirmPasswordBox.Password;
        }

        /// <summary>
        /// Debounce: the first call counts typingDelay down from 750 in 100 ms steps (650, 550 …
        /// 50, -50) and returns true after about eight ticks. A call made while the count runs
        /// resets it to 750 and returns false, and the running loop picks up the new value and
        /// keeps counting, so only the first caller ever gets true.
        /// </summary>
        protected async Task<bool> UserFinishedTyping()
        {
            return await Task.Factory.StartNew(() =>
            {
                var delay = 0;
                lock (typingDelayLock)
                {
                    if ((int)typingDelay > 0)
                    {
                        typingDelay = changeDelay;
                        return false;
                    }
                    typingDelay = delay = changeDelay;
                }

                while (delay > 0)
                {
                    Thread.Sleep(100);
                    lock (typingDelayLock)
                    {
                        if ((int)typingDelay != delay)
                        {
                            delay = (int)typingDelay;
                        }
                        else
                        {
                            typingDelay = delay = (int)typingDelay - 100;
                        }
                        if ((int)typingDelay <= 0)
                            return true;
                    }
                }
                return true;
            });
        }

        private void OnSelectingAccountType(object sender, SelectionChangedEventArgs e)
        {
            if (!(sender is RadComboBox combo)) return;
            // Account types other than "local" and "AD" leave the boxes as they were.
            switch (User.AccountType)
            {
                case "local":
                    PasswordBox.IsEnabled = true;
                    ConfirmPasswordBox.IsEnabled = true;
                    break;
                case "AD":
                    // Clears the password on the underlying user object before the boxes are
                    // disabled.
                    User.User.password = string.Empty;
                    PasswordBox.IsEnabled = false;
                    ConfirmPasswordBox.IsEnabled = false;
                    break;
            }
        }

    }
}
