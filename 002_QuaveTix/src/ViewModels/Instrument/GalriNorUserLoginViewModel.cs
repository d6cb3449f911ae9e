/*
 * Drives a login dialog for one discovered instrument: the bound User and Password are checked by
 * opening a connection to the instrument, asking ApexZPermissionLevelHelper for the user's
 * permission group, and closing the connection again. Auth is the entry point; it rejects an empty
 * password locally, calls Login, then reports the outcome through IsError, ErrorMessage and the
 * instrument's LoggedInUser. Each settable property raises PropertyChanged only when its value
 * changes, using cached event arguments. Error texts come from resources looked up on the dialog
 * window.
 */
using System;
using System.ComponentModel;
using System.Windows;
using System.Windows.Forms;
using ApexZDriver.Communication;
using ApexZDriver.Communication.Concretes;
using ApexZDriver.Instrument.JsonInterfaces;
using ApexZDriver.v210.Concretes;
using QuaveTix.Helpers;
using Telerik.Windows.Controls;

namespace QuaveTix.ViewModels.Instrument
{
    public class ApexZUserLoginViewModel : INotifyPropertyChanged
    {
        /// <summary>
        /// Dialog hosting this view model; used only to resolve localized error strings in
        /// GetString.
        /// </summary>
        private readonly RadWindow window;
        private string user;
        private bool isError;
        /// <summary>
        /// Starts as Cancel and changes only when a caller assigns DialogResult.
        /// </summary>
        private DialogResult dialogResult = DialogResult.Cancel;
        private bool isAuthenticated;
        private string password;
        private UserGroup loggedInUserPermissions;
        private AutoDiscoverResponse instrument;
        private string errorMessage;

        /// <summary>
        /// Instrument is set once here; its setter is private, so the target device stays the same
        /// for the life of the view model.
        /// </summary>
        public ApexZUserLoginViewModel(AutoDiscoverResponse instrument, RadWindow window)
        {
            this.window = window;

            this.Instrument = instrument;
        }

        public string User
        {
            get { return this.user; }
            set
            {
                // Ordinal comparison: values that differ only in case still count as a change and
                // raise the event.
                if (string.Equals(user, value, StringComparison.Ordinal))
                {
                    return;
                }

                this.user = value;

                this.OnPropertyChanged(EventArgsCache.User);
            }
        }

        public bool IsError
        {
            get { return this.isError; }
            set
            {
                if (isError == value)
                {
                    return;
                }

                this.isError = value;

                this.OnPropertyChanged(EventArgsCache.IsError);
            }
        }

        public DialogResult DialogResult
        {
            get { return this.dialogResult; }
            set
            {
                if (this.dialogResult == value)
                {
                    return;
                }

                this.dialogResult = value;

                this.OnPropertyChanged(EventArgsCache.DialogResult);
            }
        }

        public bool IsAuthenticated
        {
            get { return this.isAuthenticated; }
            set
            {
                if (this.isAuthenticated == value)
                {
                    return;
                }

                this.isAuthenticated = value;

                this.OnPropertyChanged(EventArgsCache.IsAuthenticated);
            }
        }

        public string Password
        {
            get { return this.password; }
            set
            {
                if (string.Equals(this.password, value, StringComparison.Ordinal))
                {
                    return;
                }

                this.password = value;

                this.OnPropertyChanged(EventArgsCache.Password);
            }
        }

        public UserGroup LoggedInUserPermissions
        {
            get { return this.loggedInUserPermissions; }
            set
            {
                // The static Equals is true for two nulls and otherwise defers to the type's own
                // Equals, so assigning an equal group again raises nothing.
                if (Equals(this.loggedInUserPermissions, value))
                {
                    return;
                }

                this.loggedInUserPermissions = value;

                this.OnPropertyChanged(EventArgsCache.LoggedInUserPermissions);
            }
        }

        public AutoDiscoverResponse Instrument
        {
            get { return this.instrument; }
            private set
            {
                if (Equals(this.instrument, value))
                {
                    return;
                }

                this.instrument = value;

                this.OnPropertyChanged(EventArgsCache.Instrument);
            }
        }

        public string ErrorMessage
        {
            get { return errorMessage; }
            set
            {
                if (string.Equals(this.errorMessage, value, StringComparison.Ordinal))
                {
                    return;
                }

                this.errorMessage = value;

                this.OnPropertyChanged(EventArgsCache.ErrorMessage);
            }
        }
        /// <summary>
        /// Authenticate User and Password
        /// </summary>
        /// <returns>true if authenticated</returns>
        public async System.Threading.Tasks.Task<bool> Auth()
        {
            // The previous login is cleared before any check, so a rejected attempt leaves
            // LoggedInUser null rather than naming an earlier user.
            if (this.Instrument != null)
            {
                this.Instrument.LoggedInUser = null;
            }
            // A null or empty password fails without contacting the instrument.
            if (string.IsNullOrEmpty(this.Password))
            {
                this.IsError = true;
                this.ErrorMessage = this.GetString("ApexPasswordCantBeEmpty");
                return false;
            }

            // Login already sets the error state on failure; the branch below sets it again, so
            // both paths end with matching IsError and ErrorMessage.
            var isAuthenticated = await this.Login();
            if (isAuthenticated)
            {
                this.IsError = false;
                this.ErrorMessage = string.Empty;
            }
            else
            {
                this.IsError = true;
                this.ErrorMessage = this.GetString("ApexPasswordInvalid");
            }

            if (this.Instrument != null && isAuthenticated)
            {
                // Recorded only after success, on the instrument object passed to the constructor.
                this.Instrument.LoggedInUser = this.User;
            }
            return isAuthenticated;

        }

        private string GetString(string key)
        {
            try
            {
                // FindResource searches the window, its ancestors and then application resources;
                // a missing key throws, and that is turned into an empty message instead of
                // failing the login.
                return (string)this.window.FindResource(key);
            }
            catch (ResourceReferenceKeyNotFoundException)
            {
                return string.Empty;
            }
        }

        private async System.Threading.Tasks.Task<bool> Login()
        {
            this.IsAuthenticated = false;

            if (this.Instrument != null)
            {
                // ConfigureAwait(true) resumes on the caller's synchronization context, so the
                // property updates that follow raise PropertyChanged there.
                var instrument = await ApexFactory.Connect(this.Instrument, false, 20000).ConfigureAwait(true);

                // A null group is treated below as a rejected login; any non-null group counts as
                // success.
                this.LoggedInUserPermissions = await ApexZPermissionLevelHelper.GetPermissionLevel(instrument, this.User, this.Password, null);

                // The connection serves only this check; if either await above throws, this line
                // is skipped and the exception propagates out of Auth.
                await instrument.Close(true, false, false);
            }

            if (this.LoggedInUserPermissions == null)
            {
                IsError = true;
                this.ErrorMessage = this.GetString("ApexPasswordInvalid");
            }
            else
            {
                this.IsAuthenticated = true;
            }

            return this.IsAuthenticated;
        }
        public event PropertyChangedEventHandler PropertyChanged;

        /// <summary>
        /// Copying the delegate to a local avoids a null call if the last subscriber detaches
        /// between the check and the invocation.
        /// </summary>
        protected void OnPropertyChanged(PropertyChangedEventArgs eventArgs)
        {
            var handler = this.PropertyChanged;
            if (handler != null)
            {
                handler(this, eventArgs);
            }
        }
    }
}
