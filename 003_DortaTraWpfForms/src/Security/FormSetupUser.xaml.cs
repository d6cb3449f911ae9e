/*
 * Dialog that edits the Security.ConfigUser passed to the constructor: Load copies its fields into
 * the controls, and OnOKClick validates the entries and writes them back only when every check
 * passes, setting ResultOK so the caller knows the user changed. The password is never typed here;
 * OnPasswordSetup opens FormSetupPassword and keeps its converted result in a private field, which
 * reaches ConfigUser.PasswordLogin only on OK. The combo boxes hold WinForms.ComboBoxItem entries
 * whose Data values GetIndex matches when loading and OnOKClick reads back when saving. Cancel
 * leaves ConfigUser untouched.
 */
using System;
using System.Windows;
using System.Windows.Controls;
using DortaTra.Core;
using DortaTra.Database;
using Telerik.Windows.Controls;


namespace DortaTra.WpfForms.Security
{
    /// <summary>
    /// Interaction logic for FormSetupUser.xaml
    /// </summary>
    public partial class FormSetupUser
    {
        /// <summary>
        /// Holds the login password in converted form; Load seeds it from ConfigUser,
        /// OnPasswordSetup replaces it, and OnOKClick compares it with the stored value to decide
        /// whether to stamp PasswordModifyDate.
        /// </summary>
        private string password = string.Empty;

        public FormSetupUser(global::Security.ConfigUser user)
        {
            InitializeComponent();

            ConfigUser = user;

            Load();
        }

        public global::Security.ConfigUser ConfigUser { get; set; }

        public bool ResultOK { get; set; }

        /// <summary>
        /// Greys out every password-related control unless the sender is a CheckBox that is
        /// checked; an unchecked or indeterminate box, or any other sender, disables them.
        /// </summary>
        private void ChkPasswordEnable_OnChecked(object sender, RoutedEventArgs e)
        {
            var chk = sender as System.Windows.Controls.CheckBox;
            var enable = chk is { IsChecked: true };

            LblPasswordLogin.IsEnabled = enable;
            BtnPasswordSetup.IsEnabled = enable;
            LblPasswordChangeOnLogin.IsEnabled = enable;
            ChkPasswordChangeOnLogin.IsEnabled = enable;
            LblPasswordExpires.IsEnabled = enable;
            CmbPasswordExpires.IsEnabled = enable;
        }

        /// <summary>
        /// Linear scan returning the index of the first ComboBoxItem whose Data equals the given
        /// value, or -1 when none does; entries of other types are skipped.
        /// </summary>
        private int GetIndex(object data, RadComboBox comboBox)
        {
            for (var i = 0; i < comboBox.Items.Count ; i++)
            {
                var item = comboBox.Items[i] as WinForms.ComboBoxItem;
                if (item is not null && item.Data.Equals(data))
                {
                    return i;
                }

            }

            return -1;
        }

        /// <summary>
        /// Each entry's Data is the timeout in minutes, with 0 for never; the one-hour entry stores
        /// 60, and that number is what OnOKClick copies to AutoLogoutTime.
        /// </summary>
        private void InitAutoLogoutCombo()
        {
            CmbAutoLogout.Items.Clear();
            CmbAutoLogout.Items.Add(new WinForms.ComboBoxItem(Strings.UserLogoutNever, 0));
            CmbAutoLogout.Items.Add(new WinForms.ComboBoxItem(Strings.UserLogout1Minute, 1));
            CmbAutoLogout.Items.Add(new WinForms.ComboBoxItem(Strings.UserLogout2Minutes, 2));
            CmbAutoLogout.Items.Add(new WinForms.ComboBoxItem(Strings.UserLogout3Minutes, 3));
            CmbAutoLogout.Items.Add(new WinForms.ComboBoxItem(Strings.UserLogout4Minutes, 4));
            CmbAutoLogout.Items.Add(new WinForms.ComboBoxItem(Strings.UserLogout5Minutes, 5));
            CmbAutoLogout.Items.Add(new WinForms.ComboBoxItem(Strings.UserLogout10Minutes, 10));
            CmbAutoLogout.Items.Add(new WinForms.ComboBoxItem(Strings.UserLogout20Minutes, 20));
            CmbAutoLogout.Items.Add(new WinForms.ComboBoxItem(Strings.UserLogout30Minutes, 30));
            CmbAutoLogout.Items.Add(new WinForms.ComboBoxItem(Strings.UserLogout1Hour, 60));
        }

        /// <summary>
        /// Each entry's Data is a day count, with 0 for never; months and years are stored as fixed
        /// day counts, such as 62 for two months and 365 for one year.
        /// </summary>
        private void InitPasswordExpiresCombo()
        {
            CmbPasswordExpires.Items.Clear();
            CmbPasswordExpires.Items.Add(new WinForms.ComboBoxItem(Strings.UserPasswordExpiresNever, 0));
            CmbPasswordExpires.Items.Add(new WinForms.ComboBoxItem(Strings.UserPasswordExpires1Day, 1));
            CmbPasswordExpires.Items.Add(new WinForms.ComboBoxItem(Strings.UserPasswordExpires2Days, 2));
            CmbPasswordExpires.Items.Add(new WinForms.ComboBoxItem(Strings.UserPasswordExpires3Days, 3));
            CmbPasswordExpires.Items.Add(new WinForms.ComboBoxItem(Strings.UserPasswordExpires4Days, 4));
            CmbPasswordExpires.Items.Add(new WinForms.ComboBoxItem(Strings.UserPasswordExpires5Days, 5));
            CmbPasswordExpires.Items.Add(new WinForms.ComboBoxItem(Strings.UserPasswordExpires6Days, 6));
            CmbPasswordExpires.Items.Add(new WinForms.ComboBoxItem(Strings.UserPasswordExpires1Week, 7));
            CmbPasswordExpires.Items.Add(new WinForms.ComboBoxItem(Strings.UserPasswordExpires2Weeks, 14));
            CmbPasswordExpires.Items.Add(new WinForms.ComboBoxItem(Strings.UserPasswordExpires1Month, 31));
            CmbPasswordExpires.Items.Add(new WinForms.ComboBoxItem(Strings.UserPasswordExpires2Months, 62));
            CmbPasswordExpires.Items.Add(new WinForms.ComboBoxItem(Strings.UserPasswordExpires3Months, 93));
            CmbPasswordExpires.Items.Add(new WinForms.ComboBoxItem(Strings.UserPasswordExpires6Months, 182));
            CmbPasswordExpires.Items.Add(new WinForms.ComboBoxItem(Strings.UserPasswordExpires1Year, 365));
        }

        /// <summary>
        /// Must run after ConfigUser is set, as the constructor does; with no user it returns and
        /// leaves the controls at their defaults. MaxLength limits only typing, so values loaded
        /// into Text below are not cut to these lengths.
        /// </summary>
        private void Load()
        {
            ResultOK = false;
            if (ConfigUser is null) { return; }

            ChkEnable.IsChecked = ConfigUser.Enabled;
            TxtNameLogin.MaxLength = 32;
            TxtNameFull.MaxLength = 64;
            TxtDescription.MaxLength = 64;
            PhoneNumberTextBox.MaxLength = 15;

            TxtNameLogin.Text = ConfigUser.NameLogin;
            TxtNameFull.Text = ConfigUser.NameFull;
            TxtDescription.Text = ConfigUser.Description;

            EmailNotificationEnableCheckBox.IsChecked = ConfigUser.EmailNotificationEnabled;
            EmailAddressTextBox.Text = ConfigUser.EmailAddress;

            SmsNotificationEnableCheckBox.IsChecked = ConfigUser.SmsNotificationEnabled;
            PhoneNumberTextBox.Text = ConfigUser.PhoneNumber;

            CmbAuthority.Items.Clear();

            int index;
            // A user with God authority gets a one-entry list holding only that authority, so the
            // role cannot change here; other users get every authority except God, so God can
            // never be assigned through this form.
            if (ConfigUser.Authority.Equals(global::Security.UserAuthorities.God))
            {
                var authority = global::Security.UserAuthorities.God;
                index = CmbAuthority.Items.Add(new WinForms.ComboBoxItem(authority.ToString(), authority));
                CmbAuthority.SelectedIndex = index;
            }
            else
            {
                // Authorities from high to low.
                var authorities = ((global::Security.UserAuthority[])global::Security.UserAuthorities.Collection.Clone());
                Array.Reverse(authorities);

                foreach (var authority in authorities)
                {
                    if (authority.Equals(global::Security.UserAuthorities.God))
                    {
                        continue;
                    }

                    CmbAuthority.Items.Add(new WinForms.ComboBoxItem(authority.ToString(), authority));
                }

                // If the user's authority is not in the list, nothing is selected and OnOKClick
                // refuses to save until one is picked.
                index = GetIndex(ConfigUser.Authority, CmbAuthority);
                if (index >= 0)
                {
                    CmbAuthority.SelectedIndex = index;
                }
            }

            // Auto logout time.
            InitAutoLogoutCombo();
            // A stored timeout that matches no entry falls back to the first entry; a stored 7
            // gives -1 here and then index 0, the never option.
            index = GetIndex(ConfigUser.AutoLogoutTime, CmbAutoLogout);
            if (index < 0 && CmbAutoLogout.Items.Count > 0)
            {
                index = 0;
            }

            if (index >= 0)
            {
                CmbAutoLogout.SelectedIndex = index;
            }

            // Password.
            ChkPasswordEnable.IsChecked = ConfigUser.PasswordEnabled;
            ChkPasswordChangeOnLogin.IsChecked = ConfigUser.PasswordChangeOnLogin;
            string text;
            password = ConfigUser.PasswordLogin;
            if (password.Length <= 0)
            {
                text = Strings.UserButtonEnterPassword;
            }
            else
            {
                text = Strings.UserButtonChangePassword;
            }

            // The '&' markers in the resource text are removed so they do not appear in the button
            // caption.
            BtnPasswordSetup.Content = text.Replace("&", string.Empty);

            InitPasswordExpiresCombo();
            // Same fallback as the logout combo: an unlisted day count selects the first entry,
            // never.
            index = GetIndex(ConfigUser.PasswordExpires, CmbPasswordExpires);
            if (index < 0 && CmbPasswordExpires.Items.Count > 0)
            {
                index = 0;
            }

            if (index >= 0)
            {
                CmbPasswordExpires.SelectedIndex = index;
            }

            // If this user is root, then disable the enable checkbox and
            // authority.
            var enable = true;
            // ChkEnable and CmbAuthority are locked for a God user and for a user editing their
            // own record, so neither can disable their account or change their own authority here.
            if (ConfigUser.Authority.Equals(global::Security.UserAuthorities.God))
            {
                enable = false;
            }
            else if (ConfigUser.UserID == Database.Database.UserServices.CurrentUserID)
            {
                // Disable when user modifies themselves.
                enable = false;
            }

            ChkEnable.IsEnabled = enable;
            CmbAuthority.IsEnabled = enable;
        }

        private void OnCancel(object sender, RoutedEventArgs e)
        {
            ResultOK = false;
            Close();
        }

        /// <summary>
        /// Checks run in a fixed order, and the first failure shows an error, focuses the offending
        /// control and returns with ConfigUser unchanged; fields are copied back only after all
        /// checks pass. Text fields are trimmed first, so both the checks and the saved values use
        /// the trimmed text.
        /// </summary>
        private void OnOKClick(object sender, RoutedEventArgs e)
        {
            TxtNameLogin.Text = TxtNameLogin.Text.Trim();
            TxtNameFull.Text = TxtNameFull.Text.Trim();
            TxtDescription.Text = TxtDescription.Text.Trim();

            if (CmbAuthority.SelectedIndex < 0)
            {
                MessageBox.Show(Strings.ErrorUserMustSelectAuthority, "Error", MessageBoxButton.OK, MessageBoxImage.Hand);
                CmbAuthority.Focus();
                return;
            }

            // When no item is selected the current authority is kept; the same fallback applies
            // below to the logout time and the expiry.
            var authority = ConfigUser.Authority;
            var item = (WinForms.ComboBoxItem)CmbAuthority.SelectedItem;
            if (item is not null)
            {
                authority = (global::Security.UserAuthority)item.Data;
            }

            if (CmbAutoLogout.SelectedIndex < 0)
            {
                MessageBox.Show(Strings.ErrorUserMustSelectAutoLogoutOption, "Error", MessageBoxButton.OK, MessageBoxImage.Hand);
                CmbAutoLogout.Focus();
                return;
            }

            var autoLogoutTime = ConfigUser.AutoLogoutTime;
            var item1 = (WinForms.ComboBoxItem)CmbAutoLogout.SelectedItem;
            if (item1 is not null)
            {
                autoLogoutTime = (int)item1.Data;
            }

            // Address and phone lengths are checked only when their notification is switched on;
            // otherwise any text, including empty, is saved as is.
            if (EmailNotificationEnableCheckBox.IsChecked == true && EmailAddressTextBox.Text.Length < 6)
            {
                MessageBox.Show(Strings.ErrorUserEmailAddressTooShort, "Error", MessageBoxButton.OK, MessageBoxImage.Hand);
                EmailAddressTextBox.Focus();
                return;
            }

            if (SmsNotificationEnableCheckBox.IsChecked == true)
            {
                if (PhoneNumberTextBox.Text.Length < 10)
                {
                    MessageBox.Show(Strings.ErrorUserPhoneNumberTooShort, "Error", MessageBoxButton.OK, MessageBoxImage.Hand);
                    PhoneNumberTextBox.Focus();
                    return;
                }

                // Needed despite MaxLength 15, because a longer number loaded from ConfigUser into
                // Text is not truncated.
                if (PhoneNumberTextBox.Text.Length > 15)
                {
                    MessageBox.Show(Strings.ErrorUserPhoneNumberTooLong, "Error", MessageBoxButton.OK, MessageBoxImage.Hand);
                    PhoneNumberTextBox.Focus();
                    return;
                }
            }

            // An expiry choice is required only when passwords are enabled; with passwords off and
            // nothing selected, the stored PasswordExpires is kept.
            if (ChkPasswordEnable.IsChecked == true && CmbPasswordExpires.SelectedIndex < 0)
            {
                MessageBox.Show(Strings.ErrorUserMustSelectPasswordExpireOption, "Error", MessageBoxButton.OK, MessageBoxImage.Hand);
                CmbPasswordExpires.Focus();
                return;
            }

            var passwordExpires = ConfigUser.PasswordExpires;
            var itemExpires = (WinForms.ComboBoxItem)CmbPasswordExpires.SelectedItem;
            if (itemExpires is not null)
            {
                passwordExpires = (int)itemExpires.Data;
            }

            // Unchecking a God user is refused, and the box is ticked again before returning.
            if (!(ChkEnable.IsChecked ?? false) && authority.Equals(global::Security.UserAuthorities.God))
            {
                MessageBox.Show(Strings.ErrorUserCannotDisableSuperAdmin);
                ChkEnable.IsChecked = true;
                return;
            }

            if (TxtNameLogin.Text.Length < 3)
            {
                MessageBox.Show(string.Format(Strings.ErrorUserLoginNameTooShort, 3), "Error", MessageBoxButton.OK, MessageBoxImage.Hand);
                TxtNameLogin.Focus();
                return;
            }

            if (!Database.Database.UserServices.IsLoginNameValid(TxtNameLogin.Text))
            {
                MessageBox.Show(Strings.ErrorUserLoginNameHasBadCharacters, "Error", MessageBoxButton.OK, MessageBoxImage.Hand);
                TxtNameLogin.Focus();
                return;
            }

            // A match on another UserID means the login name is taken; a match on this same user
            // is allowed so an unchanged name can be saved. Full names follow the same uniqueness
            // rule below.
            var user = Database.Database.UserServices.Items.GetByLogin(TxtNameLogin.Text);
            if ((user is not null) && (user.UserID != ConfigUser.UserID))
            {
                MessageBox.Show(Strings.ErrorUserLoginNameNotUnique, "Error", MessageBoxButton.OK, MessageBoxImage.Hand);
                TxtNameLogin.Focus();
                return;
            }

            if (TxtNameFull.Text.Length < 3)
            {
                MessageBox.Show(string.Format(Strings.ErrorUserFullNameTooShort, 3), "Error", MessageBoxButton.OK, MessageBoxImage.Hand);
                TxtNameFull.Focus();
                return;
            }

            user = Database.Database.UserServices.Items.GetByFullName(TxtNameFull.Text);
            if ((user is not null) && (user.UserID != ConfigUser.UserID))
            {
                MessageBox.Show(Strings.ErrorUserFullNameNotUnique, "Error", MessageBoxButton.OK, MessageBoxImage.Hand);
                TxtNameFull.Focus();
                return;
            }

            // If passwords are enabled but no password was ever loaded from ConfigUser or set
            // through OnPasswordSetup, saving is blocked.
            if ((ChkPasswordEnable.IsChecked ?? false ) && password.Length <= 0)
            {
                MessageBox.Show(Strings.ErrorUserMustEnterPassword, "Error", MessageBoxButton.OK, MessageBoxImage.Hand);
                BtnPasswordSetup.Focus();
                return;
            }

            // Any authority other than User must have a password, so the box is ticked for them;
            // only a false state triggers this, not an indeterminate one.
            if (ChkPasswordEnable.IsChecked == false && !authority.Equals(global::Security.UserAuthorities.User))
            {
                MessageBox.Show(Strings.ErrorUserNonUserMustHavePassword, "Error", MessageBoxButton.OK, MessageBoxImage.Hand);
                ChkPasswordEnable.IsChecked = true;
                BtnPasswordSetup.Focus();
                return;
            }

            ConfigUser.Enabled = ChkEnable.IsChecked ?? false;
            ConfigUser.NameLogin = TxtNameLogin.Text;
            ConfigUser.NameFull = TxtNameFull.Text;
            ConfigUser.Description = TxtDescription.Text;
            ConfigUser.Authority = authority;
            ConfigUser.AutoLogoutTime = autoLogoutTime;
            ConfigUser.PasswordEnabled = ChkPasswordEnable.IsChecked ?? false ;
            ConfigUser.PasswordChangeOnLogin = ChkPasswordChangeOnLogin.IsChecked ?? false;
            ConfigUser.PasswordExpires = passwordExpires;
            ConfigUser.EmailNotificationEnabled = EmailNotificationEnableCheckBox.IsChecked ?? false;
            ConfigUser.EmailAddress = EmailAddressTextBox.Text;
            ConfigUser.SmsNotificationEnabled = SmsNotificationEnableCheckBox.IsChecked ?? false;
            ConfigUser.PhoneNumber = PhoneNumberTextBox.Text;
            // PasswordModifyDate moves to the current local time only when the password differs
            // from the stored one; saving after editing only the full name leaves the date as it
            // was.
            if (!ConfigUser.PasswordLogin.Equals(password))
            {
                ConfigUser.PasswordModifyDate = DateTime.Now;
            }

            ConfigUser.PasswordLogin = password;

            ResultOK = true;
            Close();
        }

        /// <summary>
        /// Opens the password dialog modally with an empty previous password, so its repeat check
        /// compares against an empty string rather than this user's stored password. The result
        /// replaces the field only if the dialog reported OK and returned a non-empty value;
        /// cancelling keeps the earlier password.
        /// </summary>
        private void OnPasswordSetup(object sender, RoutedEventArgs e)
        {
            var f = new FormSetupPassword { Header = Strings.UserEnterNewPassword };
            f.SetLastPassword(string.Empty);
            // The enclosing WPF Window is looked up with ParentOfType so CenterOwner can center
            // the dialog over it.
            f.Owner = this.ParentOfType<Window>();
            f.WindowStartupLocation = WindowStartupLocation.CenterOwner;
            f.ShowDialog();
            if (!f.ResultOK) { return; }
            if (f.GetEnteredPassword().Length <= 0) { return; }

            password = f.GetEnteredPassword();
            BtnPasswordSetup.Content = Strings.UserButtonChangePassword.Replace("&", string.Empty);
        }
    }
}
