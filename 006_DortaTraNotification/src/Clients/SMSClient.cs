/*
 * Sends alarm text messages through Twilio's REST API. The constructor initializes the Twilio
 * client with the configured account credentials. SendNotification then formats the alarm and
 * sends it from the configured number to the user's phone number.
 */
using System;
using DortaTra.Core.Notification;
using DortaTra.DataStructures.Alarming;
using Security;
using Logging;
using Twilio;
using Twilio.Exceptions;
using Twilio.Rest.Api.V2010.Account;
using Twilio.Types;

namespace DortaTra.Notification.Clients
{
    public class SMSClient
    {
        /// <summary>
        /// Set once InitializeClient completes; SendNotification initializes again only while this
        /// is false.
        /// </summary>
        private bool initialized;

        private ConfigNotification notificationConfig;

        public SMSClient(ConfigNotification configNotification)
        {
            notificationConfig = configNotification;
            InitializeClient();
        }
               

        public bool SendNotification(ConfigUser user, AlarmLogEntry data)
        {
            if (!initialized)
            {
                InitializeClient();
            }

            var message = FormatMessage(data);

            // SendSMS logs failures and returns false, but that result is not passed on, so this
            // method returns true after any attempt.
            SendSMS(notificationConfig.AssignedNumber, user.PhoneNumber, message, data);
            
            return true;
        }

        private void InitializeClient()
        {
            // TwilioClient keeps its credentials statically, so this call sets them for the whole
            // process. The most recently created SMSClient decides which account is used.
            TwilioClient.Init(notificationConfig.AccountSid, notificationConfig.AuthToken);
            initialized = true;            
        }

        private string FormatMessage(AlarmLogEntry data)
        {
            // A null alarm message is sent as an empty body; NotificationService already skips SMS
            // when the message is null or empty.
            return data.Message ?? "";
        }

        private bool SendSMS(string assignedNumber, string destinationNumber, string bodyMessage, AlarmLogEntry alarm)
        {
            try
            {
                PhoneNumber assignedPhoneNumber = new PhoneNumber(assignedNumber);
                MessageResource.Create(
                    to: new PhoneNumber(destinationNumber),
                    from: assignedPhoneNumber,
                    body: bodyMessage
                );
                
                DiagnosticServices.Log($"Alarm with alarm log id {alarm.DataSetID} occurred at {alarm.TimeStamp}, SMS was sent to {destinationNumber}");                
            }
            catch (TwilioException ex)
            {
                // Twilio errors and other exceptions are handled the same way: they are logged
                // with the alarm id and destination, and false is returned.
                DiagnosticServices.Log(ex);
                DiagnosticServices.Log(
                    $"Alarm with Alarm log id {alarm.DataSetID} occurred at {alarm.TimeStamp}, Failed to send SMS to {destinationNumber}");
                return false;
            }
            catch (Exception ex)
            {
                DiagnosticServices.Log(ex);
                DiagnosticServices.Log(
                    $"Alarm with Alarm log id {alarm.DataSetID} occurred at {alarm.TimeStamp}, Failed to send SMS to {destinationNumber}");
                return false;
            }

            return true;
        }        
    }
}
