/*
 * Sends an alarm to each user by email, SMS or both, as the configuration's and the user's enabled
 * flags allow. The email and SMS clients are cached in static fields and reused across calls. One
 * instance serves every user and every later call until newChanges asks for a rebuild.
 */
using System;
using DortaTra.Core.Notification;
using DortaTra.DataStructures.Alarming;
using Security;
using Logging;
using DortaTra.Notification.Clients;

namespace DortaTra.Notification
{
    public static class NotificationService
    {
        /// <summary>
        /// Each cached client keeps the configuration it was built with; passing a different
        /// configuration without newChanges still sends with the old one.
        /// </summary>
        private static EmailClient emailClient;
        private static SMSClient smsClient;

        static NotificationService()
        {
        }

        /// <summary>
        /// Sends a notification based on the passed alarmLogEntry to each user.
        /// Failed notifications are logged.
        /// Returns false only if no notification configuration is given.
        /// </summary>
        public static bool SendNotification(ConfigNotification notificationConfiguration, UserCollection users, AlarmLogEntry data, bool newChanges = false)
        {
            if (notificationConfiguration == null)
            {
                return false;
            }
            try
            {
                foreach (ConfigUser user in users)
                {
                    if (notificationConfiguration.EmailNotificationEnabled && user.EmailNotificationEnabled)
                    {
                        // Rebuilt when no client exists yet or newChanges is true, so a changed
                        // configuration takes effect only with that flag.
                        if (emailClient == null | newChanges)
                        {
                            emailClient = new EmailClient(notificationConfiguration);
                        }

                        // Result blocks until the email send completes, so users are handled one
                        // at a time.
                        if (!emailClient.SendNotification(user, data).Result)
                        {
                            DiagnosticServices.Log(
                                $"Alarm email notification to \"{user.NameFull}\" at \"{user.EmailAddress}\" did not succeed.");
                        }
                    }

                    // SMS is skipped when the alarm has no message text, even if SMS is enabled.
                    if (notificationConfiguration.SmsNotificationEnabled && user.SmsNotificationEnabled && !string.IsNullOrEmpty(data.Message))
                    {
                        if (smsClient == null | newChanges)
                        {
                            smsClient = new SMSClient(notificationConfiguration);
                        }

                        if (!smsClient.SendNotification(user, data))
                        {
                            DiagnosticServices.Log(
                                $"Alarm SMS notification to \"{user.NameFull}\" at \"{user.PhoneNumber}\" did not succeed.");
                        }
                    }
                }
            }
            catch (Exception ex)
            {
                // An exception ends the loop, so users after the failing one get no notification
                // for this alarm; the method still returns true.
                DiagnosticServices.Log(ex.Message);
            }

            return true;
        }
    }
}
