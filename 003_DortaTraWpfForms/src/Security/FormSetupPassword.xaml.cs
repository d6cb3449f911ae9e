/*
 * Modal dialog that asks for a new password twice, checks it, and hands back the value produced by
 * UserServices.EncryptPassword. A caller may pass the previous password, in that same converted
 * form, through SetLastPassword, then show the dialog and read ResultOK and GetEnteredPassword
 * afterwards. OnOKClick runs its checks in order and stops at the first failure, which shows an
 * error and clears both boxes.
 */
using DortaTra.Core;
using DortaTra.Database;
using System;
using System.Windows;

namespace DortaTra.WpfForms.Security
{
    /// <summary>
    /// Interaction logic for FormSetupPassword.xaml
    /// </summary>
    public partial class FormSetupPassword
    {
        /// <summary>
        /// Previous password in converted form; it stays null until SetLastPassword runs, and null
        /// or empty input is stored as an empty string.
        /// </summary>
        private string lastPassword;
        private string newPassword;

        public FormSetupPassword()
        {
            InitializeComponent();
            Load();
        }

        public bool ResultOK { get; set; }

        public void SetLastPassword(string slastPassword)
        {
            if (string.IsNullOrEmpty(slastPassword))
            {
                lastPassword = string.Empty;
                return;
            }

            lastPassword = slastPassword;
        }

        public string GetEnteredPassword() => newPassword;

        private void Load()
        {
            newPassword = string.Empty;
            TxtPassword.Password = string.Empty;
            TxtConfirm.Password = string.Empty;
            TxtPassword.MaxLength = 32;
            TxtConfirm.MaxLength = 32;
        }

        private void ClearFields()
        {
            TxtPassword.Password = string.Empty;
            TxtConfirm.Password = string.Empty;
            TxtPassword.Focus();
        }

        private void OnOKClick(object sender, RoutedEventArgs e)
        {
            // Check password.
            var password = TxtPassword.Password;
            // The minimum comes from a stored property, with 6 passed as the default; with 6, a
            // five-character entry is rejected here.
            int minLength = Database.Properties.PropertyManager.Get("login_minimum_password_length", 6);
            if (password.Length < minLength)
            {
                var message = string.Format(Strings.ErrorPasswordTooSmall, minLength);
                PromptMessageBox(message);
                return;
            }

            if (!Database.Database.UserServices.IsLoginPasswordValid(password))
            {
                PromptMessageBox(Strings.ErrorPasswordHasBadCharacters);
                return;
            }

            if (!password.Equals(TxtConfirm.Password))
            {
                PromptMessageBox(Strings.ErrorPasswordsDontMatch);
                return;
            }

            // Check encrypted password.
            password = Database.Database.UserServices.EncryptPassword(password);

            // The comparison is between converted values, so lastPassword must already be in that
            // form for a reused password to match; a null lastPassword never matches.
            if (password.Equals(lastPassword))
            {
                PromptMessageBox(Strings.ErrorPasswordMustChange);
                return;
            }

            newPassword = password;
            ResultOK = true;
            Close();
        }

        /// <summary>
        /// Every validation failure goes through here, so both boxes are emptied and focus returns
        /// to the first one.
        /// </summary>
        private void PromptMessageBox(string message)
        {
            MessageBox.Show(message, "Error", MessageBoxButton.OK, MessageBoxImage.Hand);
            ClearFields();
        }

        private void OnCancel(object sender, RoutedEventArgs e)
        {
            ResultOK = false;
            Close();
        }
    }
}
