using System;
using System.ComponentModel;
using System.Runtime.CompilerServices;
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
    /// Interaction logic for SetPasswordWindow.xaml
    /// </summary>
    public partial class SetPasswordWindow : RadWindow, INotifyPropertyChanged, IDataErrorInfo
    {

        private string confirmedPassword;
        private bool validPassword;
        private UserViewModel user;

        private readonly int changeDelay = 750;
        private object typingDelay = 0;
        private readonly object typingDelayLock = new object();
        public event PropertyChangedEventHandler PropertyChanged;

        public SetPasswordWindow()
        {
            InitializeComponent();
            DataContextChanged += OnDataContextChanged;
            Loaded += SetPasswordWindow_Loaded;
        }


        public string ConfirmedPassword
        {
            get { return confirmedPassword; }
            set
            {
                if (string.Equals(confirmedPassword, value, StringComparison.Ordinal))
                    return;
                confirmedPassword = value;
                OnPropertyChanged();
            }
        }

        /// <summary>
        /// The object-level error is always empty; only the indexer reports problems.
        /// </summary>
        public string Error => string.Empty;

        public bool ValidPassword
        {
            get { return validPassword; }
            set
            {
                if (validPassword == value)
                    return;
                validPassword = value;
                // Listeners are notified under the name "Item" as well as ValidPassword, so
                // anything bound through the indexer is also told to re-read.
                OnPropertyChanged("Item");
                OnPropertyChanged();
            }
        }

        private UserViewModel User
        {
            get { return user; }
            set
            {
                if (Equals(user, value))
                    return;
                user = value;
                OnPropertyChanged();
            }
        }

        /// <summary>
        ///     Tell the program to check if the match and notify the user accordingly
        /// </summary>
        /// <param name="columnName"></param>
        /// <returns></returns>
        public string this[string columnName]
        {
            get
            {
                // Only the "ValidUser" key can give an error, and only after a failed OK with
                // something typed; with both boxes empty no message is shown.
                if (columnName == "ValidUser" && !ValidPassword && PasswordEntered())
                    return "The passwords must match.";
                return string.Empty;
            }
        }

        protected virtual void OnPropertyChanged([CallerMemberName] string propertyName = null)
        {
            PropertyChanged?.Invoke(this, new PropertyChangedEventArgs(propertyName));
        }

        /// <summary>
        ///     Pass the entered passwords on to the user.
        /// </summary>
        /// <param name="sender"></param>
        /// <param name="e"></param>
        protected void PasswordChanged(object sender, RoutedEventArgs e)
        {
            User.Password = PasswordBox.Password;
            User.PasswordConfirmation = ConfirmPasswordBox.Password;
        }

        /// <summary>
        ///     Checks if both passwords are not null or empty
        /// </summary>
        /// <returns></returns>
        protected bool PasswordEntered()
        {
            // Only both boxes empty counts as nothing entered; one filled box is enough to return
            // true.
            if (string.IsNullOrEmpty(PasswordBox.Password) && string.IsNullOrEmpty(ConfirmPasswordBox.Password))
                return false;
            return true;
        }

        /// <summary>
        ///     Checks if both the passwords entered are the same
        /// </summary>
        /// <returns></returns>
        protected bool PasswordIsValid()
        {
            // An empty pair fails through PasswordEntered. One empty and one filled box fails on
            // the comparison.
            return PasswordEntered() && PasswordBox.Password == ConfirmPasswordBox.Password;
        }

        /// <summary>
        ///     Waits until the user stops typing.
        /// </summary>
        /// <returns></returns>
        protected async Task<bool> UserFinishedTyping()
        {
            // typingDelay holds the milliseconds left. The first caller starts a 750 ms countdown
            // in 100 ms ticks and gets true when it reaches zero or below. A call made while the
            // countdown runs resets it to 750 and returns false at once. With no reset the first
            // caller gets true after eight ticks (750 to -50), about 800 ms.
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
                        // A changed value means another call reset the countdown, so this tick
                        // adopts the new value instead of counting down.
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

        /// <summary>
        ///     Close the corrent window.
        /// </summary>
        /// <param name="sender"></param>
        /// <param name="e"></param>
        private void CancelButton_OnClick(object sender, RoutedEventArgs e)
        {
            Close();
        }

        /// <summary>
        ///     Used to validate a users password. If everything checks out then save the new password.
        /// </summary>
        /// <param name="sender"></param>
        /// <param name="e"></param>
        private void OkButton_OnClick(object sender, RoutedEventArgs e)
        {
            // The result is stored before the check so the indexer can report the mismatch.
            // Raising "ValidUser" makes the bound error text refresh.
            ValidPassword = PasswordIsValid();
            if (!ValidPassword)
            {
                OnPropertyChanged("ValidUser");
                return;
            }


            var newPassword = PasswordBox.Password;
            // The dialog result is whatever SetPassword returns, so a false from it closes the
            // window and the panel does not update the user.
            DialogResult = User.SetPassword(newPassword, false);
            Close();
        }

        /// <summary>
        ///     When the context of the window changes update local variables
        ///     So that the input fields are up to date.
        /// </summary>
        /// <param name="sender"></param>
        /// <param name="e"></param>
        private void OnDataContextChanged(object sender, DependencyPropertyChangedEventArgs e)
        {
            // Validation is off from the moment the context is attached until Loaded turns it back
            // on.
            var dataContext = e.NewValue as UserViewModel;
            if (dataContext != null)
                dataContext.EnableValidation = false;
            DataContext = dataContext;
            User = dataContext;
        }

        /// <summary>
        ///     update the validation when the window is fully loaded
        /// </summary>
        /// <param name="sender"></param>
        /// <param name="e"></param>
        private void SetPasswordWindow_Loaded(object sender, RoutedEventArgs e)
        {
            // This requires a UserViewModel to have been set as DataContext before the window
            // loads.
            User.EnableValidation = true;
        }
    }
}
