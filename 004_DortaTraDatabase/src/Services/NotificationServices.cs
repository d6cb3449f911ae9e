/*
 * Maps the notification settings held by PropertyManager to and from a ConfigNotification object.
 * GetConfiguration reads each stored setting, cleans the strings and decodes the stored password.
 * StoreNotificationConfiguration writes each field back, trimming strings and Base64-encoding the
 * password, then sets the static NewChanges flag. That flag stays set until ResetNewChangesFlag
 * clears it, so another part of the program can poll for saved changes. The keys here are literal
 * strings and must match the stored names exactly, including the space in the user-name key, since
 * PropertyManager.Set updates only keys it already holds.
 */
using System;
using System.Text;
using DortaTra.Core.Notification;

namespace DortaTra.Database.Services
{
    public class NotificationServices
    {
        /// <summary>
        /// Static and shared by all callers; set by StoreNotificationConfiguration and cleared only
        /// by ResetNewChangesFlag.
        /// </summary>
        public static bool NewChanges { get; set; }


        public static ConfigNotification GetConfiguration()
        {
            var notification = new ConfigNotification();

            // Both use -1 as the default, so a missing, unparsable or non-positive value, such as
            // a stored port of "0", keeps the value ConfigNotification already has, while a stored
            // timeout of 1500 is taken as is.
            int portNumber = DortaTra.Database.Properties.PropertyManager.Get("notification_port_number", -1);
            int timeout = DortaTra.Database.Properties.PropertyManager.Get("notification_timeout", -1);

            notification.EmailNotificationEnabled = DortaTra.Database.Properties.PropertyManager.Get("notification_email_enabled", false);
            notification.HostName = DortaTra.Core.StringHelpers.CleanString(DortaTra.Database.Properties.PropertyManager.Get("notification_host_name", string.Empty));
            notification.PortNumber = portNumber < 1 ? notification.PortNumber : portNumber;
            notification.EmailAddress = DortaTra.Core.StringHelpers.CleanString(DortaTra.Database.Properties.PropertyManager.Get("notification_email_address", string.Empty));
            notification.User = DortaTra.Core.StringHelpers.CleanString(DortaTra.Database.Properties.PropertyManager.Get("notification_email username", string.Empty));
            // Stored text that is not valid Base64 makes FromBase64String throw a FormatException,
            // which leaves this method.
            notification.EmailPassword = Base64Decode(DortaTra.Core.StringHelpers.CleanString(DortaTra.Database.Properties.PropertyManager.Get("notification_email_password", string.Empty)));
            notification.SetEncryptionProtocol(DortaTra.Core.StringHelpers.CleanString(DortaTra.Database.Properties.PropertyManager.Get("notification_email_encryption", string.Empty)));
            notification.SetAuthenticationType(DortaTra.Core.StringHelpers.CleanString(DortaTra.Database.Properties.PropertyManager.Get("notification_email_authentication", string.Empty)));

            notification.SmsNotificationEnabled = DortaTra.Database.Properties.PropertyManager.Get("notification_sms_enabled", false);
            notification.Timeout = timeout < 1 ? notification.Timeout : timeout;
            notification.AccountSid = DortaTra.Core.StringHelpers.CleanString(DortaTra.Database.Properties.PropertyManager.Get("notification_account_sid", string.Empty));
            notification.AdvancedMode = DortaTra.Database.Properties.PropertyManager.Get("notification_advanced_mode", false);
            notification.AuthToken = DortaTra.Core.StringHelpers.CleanString(DortaTra.Database.Properties.PropertyManager.Get("notification_auth_token", string.Empty));
            notification.AuthenticationRequired = DortaTra.Database.Properties.PropertyManager.Get("notification_authentication_required", false);
            notification.AssignedNumber = DortaTra.Core.StringHelpers.CleanString(DortaTra.Database.Properties.PropertyManager.Get("notification_assigned_number", string.Empty));
            return notification;
        }

        public static void ResetNewChangesFlag()
        {
            NewChanges = false;
        }

        /// <summary>
        /// The results of the individual Set calls are not checked, so true is returned whenever no
        /// exception occurs, and NewChanges is set only after every field has been written.
        /// </summary>
        public static bool StoreNotificationConfiguration(ConfigNotification notification)
        {
            DortaTra.Database.Properties.PropertyManager.Set("notification_email_enabled", notification.EmailNotificationEnabled);
            DortaTra.Database.Properties.PropertyManager.Set("notification_host_name", notification.HostName.Trim());
            DortaTra.Database.Properties.PropertyManager.Set("notification_port_number", notification.PortNumber);
            DortaTra.Database.Properties.PropertyManager.Set("notification_email_address", notification.EmailAddress.Trim());
            DortaTra.Database.Properties.PropertyManager.Set("notification_email username", notification.User.Trim());
            DortaTra.Database.Properties.PropertyManager.Set("notification_email_password", Base64Encode(notification.EmailPassword.Trim()));
            DortaTra.Database.Properties.PropertyManager.Set("notification_advanced_mode", notification.AdvancedMode);
            DortaTra.Database.Properties.PropertyManager.Set("notification_authentication_required", notification.AuthenticationRequired);
            DortaTra.Database.Properties.PropertyManager.Set("notification_email_encryption", notification.Protocol);
            DortaTra.Database.Properties.PropertyManager.Set("notification_email_authentication", notification.Authentication);

            DortaTra.Database.Properties.PropertyManager.Set("notification_sms_enabled", notification.SmsNotificationEnabled);
            DortaTra.Database.Properties.PropertyManager.Set("notification_timeout", notification.Timeout);
            DortaTra.Database.Properties.PropertyManager.Set("notification_account_sid", notification.AccountSid.Trim());
            DortaTra.Database.Properties.PropertyManager.Set("notification_auth_token", notification.AuthToken.Trim());
            DortaTra.Database.Properties.PropertyManager.Set("notification_assigned_number", notification.AssignedNumber.Trim());

            NewChanges = true;

            return true;
        }

        private static string Base64Decode(string base64EncodedData)
        {
            var base64EncodedBytes = System.Convert.FromBase64String(base64EncodedData);
            return UTF8Encoding.UTF8.GetString(base64EncodedBytes);
        }

        /// <summary>
        /// Encodes the UTF-8 bytes of the text as Base64, so "ab" becomes "YWI="; Base64Decode
        /// reverses this when the configuration is read.
        /// </summary>
        private static string Base64Encode(string plainText)
        {
            var plainTextBytes = System.Text.Encoding.UTF8.GetBytes(plainText);
            return System.Convert.ToBase64String(plainTextBytes);
        }
    }
}
