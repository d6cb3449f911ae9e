using AegisImplicitMail;
using DortaTra.Core.Notification;
using DortaTra.Database.Database;
using DortaTra.Database.Properties;
using DortaTra.WpfForms.Extensions;
using DortaTra.WpfForms.Notification;
using Xunit;

namespace DortaTra.WpfForms.Tests
{
    /// <summary>
    /// WPF does not run under Mono: these call the code the e-mail, user and password windows run
    /// on their fields.
    /// </summary>
    [Collection("Database")]
    public class FormRulesTests
    {
        public FormRulesTests(MainDatabase db) { }

        [Fact]
        public void EmailAddressesAndTheEmailFormFieldsAreChecked()
        {
            Assert.True("ann@example.com".IsValidEmail());
            Assert.False("Ann <ann@example.com>".IsValidEmail());
            Assert.False("ann@example".IsValidEmail());
            Assert.False("ann@@example.com".IsValidEmail());
            Assert.False(((string)null).IsValidEmail());

            var config = new ConfigNotification { HostName = "127.0.0.1", PortNumber = 65534 };
            Assert.True(EmailNotificationChecks.ValidHost(config) && EmailNotificationChecks.ValidPort(config, "65534"));
            // An emptied box leaves the old number in the config; the text decides.
            Assert.False(EmailNotificationChecks.ValidPort(config, string.Empty));
            config.PortNumber = 1;
            Assert.False(EmailNotificationChecks.ValidPort(config, "1"));
            config.Timeout = 0;
            Assert.False(EmailNotificationChecks.ValidTimeout(config, "0"));

            // User name and password count only when the server requires authentication.
            Assert.True(EmailNotificationChecks.ValidUserName(false, string.Empty) && EmailNotificationChecks.ValidPassword(false, string.Empty));
            Assert.False(EmailNotificationChecks.ValidUserName(true, string.Empty));
            Assert.False(EmailNotificationChecks.ValidPassword(true, "two words"));
            Assert.True(EmailNotificationChecks.ValidPasswordLength(true, new string('x', 256)));
            Assert.False(EmailNotificationChecks.ValidPasswordLength(true, new string('x', 257)));
        }

        [Fact]
        public void ChangingTheSecurityMoveOnlyADefaultPortToTheNewDefault()
        {
            Assert.Equal(465, EmailNotificationChecks.PortForProtocol(SslMode.Auto, SslMode.Explicit, 25));
            Assert.Equal(587, EmailNotificationChecks.PortForProtocol(SslMode.Explicit, SslMode.Implicit, 465));
            Assert.Equal(25, EmailNotificationChecks.PortForProtocol(SslMode.Implicit, SslMode.None, 587));
            Assert.Equal(2525, EmailNotificationChecks.PortForProtocol(SslMode.Explicit, SslMode.Implicit, 2525));
            // Modes without a default of their own leave the port.
            Assert.Equal(25, EmailNotificationChecks.PortForProtocol(SslMode.None, SslMode.StartTlsWhenAvailable, 25));
        }

        [Fact]
        public void UserAndPasswordFormsCheckWhatTheDatabaseHolds()
        {
            // The password form: the stored minimum length, the allowed characters, and the
            // "must change" test on encrypted text against the stored password.
            Assert.Equal(6, PropertyManager.Get("login_minimum_password_length", 6));
            Assert.False(UserServices.IsLoginPasswordValid("pass word"));
            string last = UserServices.EncryptPassword("Secret9");
            Assert.Equal(last, UserServices.EncryptPassword("Secret9"));
            Assert.NotEqual(last, UserServices.EncryptPassword("Secret8"));
            global::Security.ConfigUser admin = UserServices.Items.GetByLogin("admin");

            // The user form: login and full names are unique except for the user's own record.
            Assert.False(UserServices.IsLoginNameValid("bad name!"));
            Assert.Equal(admin.UserID, UserServices.Items.GetByLogin("ADMIN").UserID);
            Assert.Equal(admin.UserID, UserServices.Items.GetByFullName(admin.NameFull).UserID);
            Assert.Null(UserServices.Items.GetByLogin("nobody"));
        }
    }
}
