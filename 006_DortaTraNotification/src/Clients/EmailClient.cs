/*
 * Sends alarm and test emails through the AegisImplicitMail mailer, and probes an SMTP server to
 * find security and authentication settings that work. TestServer picks which authentication types
 * to try and calls DetectSslType for each one; DetectSslType tries SSL modes in turn with a
 * connection test. Both probes write what worked back into the shared ConfigNotification:
 * AuthenticationType in DetectSslType and SslMode in TestServer. SendEmail later reads those same
 * fields, so running TestServer first lets later sends use the detected settings.
 */
using System;
using System.Collections.Generic;
using System.Linq;
using System.Threading;
using System.Threading.Tasks;
using AegisImplicitMail;
using DortaTra.Core.Notification;
using DortaTra.DataStructures.Alarming;
using Security;
using Logging;

namespace DortaTra.Notification.Clients
{
    public class EmailClient
    {
        /// <summary>
        /// Captured at construction; SendNotification takes the sender address from it and passes
        /// it whole to SendEmail.
        /// </summary>
        private readonly ConfigNotification notificationConfig;        

        public EmailClient(ConfigNotification notificationConfig)
        {
            this.notificationConfig = notificationConfig;
        }

        /// <summary>
        /// The test mail is sent with the configuration's own SslMode and AuthenticationType.
        /// Errors are logged and rethrown, so the caller can show them.
        /// </summary>
        public static async Task<bool> SendTestEmail(string sender, ConfigNotification configNotification, ConfigUser reciever)
        {
            try
            {
                var mimeMsg = new MimeMailMessage();
                mimeMsg.Subject = "Alarm Notification Setup Test";
                // An empty or null sender falls back to a fixed no-reply address; From below and
                // GetFormattedMessage use the same fallback.
                mimeMsg.Sender = new MimeMailAddress(string.IsNullOrEmpty(sender) ? "DoNotReply@alarmNotification.com" : sender);
                mimeMsg.To.Add(new MimeMailAddress(reciever.EmailAddress));                         
                mimeMsg.From = new MimeMailAddress(string.IsNullOrEmpty(sender) ? "DoNotReply@alarmNotification.com" : sender); 
                mimeMsg.Body = "Hello this is a test email from DortaTra Alarm Notifications Setup \r\n\r\nYour alarm notifications were successfully enabled.";

                MimeMailer mailer = new MimeMailer();
                mailer.SslType = configNotification.SslMode;
                mailer.AuthenticationMode = configNotification.AuthenticationType;
                mailer.Port = configNotification.PortNumber;
                mailer.Host = configNotification.HostName;
                mailer.User = configNotification.User;
                mailer.Password = configNotification.EmailPassword;

                // SendMail runs on a thread-pool thread; any exception it throws surfaces at this
                // await and goes to the catch below.
                await Task.Run(() =>
                {
                    mailer.SendMail(mimeMsg);
                });

            }
            catch (Exception ex)
            {
                DiagnosticServices.Log(ex);
                DiagnosticServices.Log($"Failed to send  test email to {reciever.EmailAddress}");
                throw;
            }
            return true;
        }

        /// <summary>
        /// Returns "Success" when some authentication type and SSL mode pass a connection test.
        /// Otherwise it returns the EmailErrorMessages text mapped from the last captured error. On
        /// success, configNotification.SslMode and AuthenticationType are overwritten with the
        /// working values.
        /// </summary>
        public static async Task<string> TestServer(ConfigNotification configNotification, CancellationToken cancellationToken)
        {
            bool test = false;
            string errorMessage = string.Empty;
            try
            {                
                // errorMessage is captured by the lambda, so after the await it holds the out
                // value from the last DetectSslType call made.
                test = await Task.Run(() => 
                {                    
                    List<AuthenticationType> authTypes = new List<AuthenticationType>();
                    bool valid = false;

                    // Order of attempts: advanced mode tries only the configured type; otherwise
                    // Login is tried before Plain when authentication is required, and only None
                    // is tried when it is not.
                    if (configNotification.AdvancedMode)
                    {
                        authTypes.Add(configNotification.AuthenticationType);
                    }

                    else if (configNotification.AuthenticationRequired)
                    {
                        authTypes.AddRange(new []{ AuthenticationType.Login, AuthenticationType.Plain });
                    }

                    else 
                    {
                        authTypes.Add(AuthenticationType.None);
                    }
                    foreach (var authType in authTypes)
                    {
                        if (!cancellationToken.IsCancellationRequested)
                        {
                            try
                            {
                                SslMode? configSslMode = DetectSslType(configNotification, authType, cancellationToken, out errorMessage);
                                // Success stores the SSL mode and stops the loop. Any mapped error
                                // other than Unknown, ProtocolError or AuthenticationTypeFailed
                                // (for example IncorrectCredentials) also stops it, because only
                                // those three lead to another type being tried.
                                var errorResponseMessage = EmailErrorMessages.GetEmailErrorMessage(errorMessage);

                                if (configSslMode != null)
                                {
                                    valid = true;
                                    configNotification.SslMode = (SslMode)configSslMode;
                                    break;
                                }
                                else if (!errorResponseMessage.Equals(EmailErrorMessages.Unknown) && !errorResponseMessage.Equals(EmailErrorMessages.ProtocolError) && !errorResponseMessage.Equals(EmailErrorMessages.AuthenticationTypeFailed))
                                {
                                    break;
                                }
                            }
                            catch (Exception ex)
                            {
                                Console.WriteLine($"SMTP server doesn't use \'{authType.ToString()}\'.\r\n{ex.Message}");

                                // An exception for an earlier type is only written to the console
                                // before the next type is tried. On the last type it is rethrown
                                // to the outer catch, which logs it and leaves test false.
                                if (authType == authTypes.Last())
                                {
                                    throw ex;
                                }
                            }

                        }
                        else
                        {
                            break;
                        }
                    }
                    return valid;
                });
            }
            catch (Exception ex)
            {
                DiagnosticServices.Log(ex);
                Console.WriteLine($"SMTP server configuration issue, possibly a connection issue.\r\n{ex.Message}");
            }

            // When test is false, errorMessage holds the last captured library text; text that
            // matches no known case maps to Unknown.
            if (!test)
            {
                DiagnosticServices.Log(errorMessage);
                return EmailErrorMessages.GetEmailErrorMessage(errorMessage);
            }
            return "Success";
        }        

        /// <summary>
        /// SendEmail logs failures and returns false instead of throwing, and that result is not
        /// passed on. This method therefore returns true once the await completes.
        /// </summary>
        public async Task<bool> SendNotification(ConfigUser user, AlarmLogEntry data)
        {
            var mailMessage = GetFormattedMessage(notificationConfig.EmailAddress, user, data);

            await SendEmail(notificationConfig, mailMessage, data).ConfigureAwait(false);

            return true;
        }

        /// <summary>
        /// Returns the first SSL mode whose connection test passes under the given authentication
        /// type, or null. With AutoDetect the list is AutoDetect followed by SslTls and
        /// StartTlsWhenAvailable when authentication is required, or by None otherwise; any other
        /// setting is tried alone.
        /// </summary>
        protected static SslMode? DetectSslType(ConfigNotification configNotification, AuthenticationType authenticationType, CancellationToken cancellationToken, out string errorMessage)
        {
            List<SslMode> sslModes = new List<SslMode>();
            SslMode? result = null; //if a valid SslMode configuration is detected, store it in result
            string errMsg = string.Empty;

            if (configNotification.SslMode == SslMode.AutoDetect)
            {
                sslModes.Add(SslMode.AutoDetect);
                SslMode[] autoDetectSslModes = configNotification.AuthenticationRequired ? new[] { SslMode.SslTls, SslMode.StartTlsWhenAvailable } : new []{ SslMode.None }; //uses order of preference
                sslModes.AddRange(autoDetectSslModes);
            }
            else
            {
                sslModes.Add(configNotification.SslMode);
            }

            foreach (var sslMode in sslModes)
            {
                try
                {                    
                    // A new client is made for each attempt and disposed after it. Without
                    // required authentication, the email address is used as the user name instead
                    // of User.
                    using (var smtpClient = new SmtpSocketClient(null)
                           {
                               Host = configNotification.HostName,
                               Port = configNotification.PortNumber,
                               User = configNotification.AuthenticationRequired ? configNotification.User : configNotification.EmailAddress,
                               Password = configNotification.EmailPassword,
                               Timeout = configNotification.Timeout,
                               SslType = sslMode,
                               AuthenticationMode = authenticationType,
                           })
                    {
                        // Captures the library's error text for this attempt; it leaves through
                        // errorMessage, and the callers map it.
                        smtpClient.SendCompleted += (sender, args) => { errMsg = args.Error.Message; };
                        var t = Task.Factory.StartNew(() => 
                        {
                            try
                            {
                                var res = smtpClient.TestConnection();
                                // On success the client's authentication mode is written back into
                                // the shared configuration, which SendEmail later uses.
                                if(res) configNotification.AuthenticationType = smtpClient.AuthenticationMode; //setting proper authentication type    
                                return res;
                            }
                            catch (Exception ex)
                            {
                                throw ex;
                            }                            
                        }, cancellationToken);
                        // Waits up to Timeout or until cancellation. A cancelled token throws here
                        // and is handled by the catch below like any other failure of this mode.
                        t.Wait(configNotification.Timeout, cancellationToken);

                        if (t.Result)
                        {
                            result = sslMode;
                            break;
                        }
                        else
                        {
                            result = null;
                            string emailErrorMessage = EmailErrorMessages.GetEmailErrorMessage(errMsg);
                            // Only Unknown and ProtocolError let the next SSL mode be tried; any
                            // other mapped error, such as IncorrectCredentials, ends the search
                            // with a null result.
                            if (!emailErrorMessage.Equals(EmailErrorMessages.Unknown) && !emailErrorMessage.Equals(EmailErrorMessages.ProtocolError))
                            {                                
                                break;
                            }
                        }
                    }
                }
                catch (Exception ex)
                {
                    Console.WriteLine($"SMTP server doesn't use \'{sslMode.ToString()}\'.\r\n{ex.Message}");

                    // Exceptions from earlier modes go to the console and the next mode is tried;
                    // on the last mode the exception is rethrown to TestServer.
                    if (sslMode == sslModes.Last())
                    {
                        throw ex;
                    }
                }

            }

            errorMessage = errMsg;
            return result;
        }

        /// <summary>
        /// Subscribed by SendEmail. It logs the error text when the send failed, and otherwise the
        /// first recipient and the subject of the sent message.
        /// </summary>
        private void ClientOnSendCompleted(object sender, System.ComponentModel.AsyncCompletedEventArgs e)
        {
            if (e.Error != null)
            {
                DiagnosticServices.Log($"Error Sending email {e.Error.Message}");
                return;
            }

            if (sender is MimeMailer clientEvent)
            {
                DiagnosticServices.Log($"Email Sent to: {clientEvent.MailMessage.To[0].Address}   Subject: {clientEvent.MailMessage.Subject}");
            }
        }

        /// <summary>
        /// Subject and body are built from the alarm's timestamp, message and old and new status.
        /// Any exception while building returns null, which SendEmail then receives as its mail
        /// argument.
        /// </summary>
        private AbstractMailMessage GetFormattedMessage(string sender, ConfigUser reciever, AlarmLogEntry data)
        {
            try
            {
                MimeMailMessage mimeMsg = new MimeMailMessage
                {
                    Sender = new MimeMailAddress(string.IsNullOrEmpty(sender) ? "DoNotReply@alarmNotification.com" : sender),
                    From = new MimeMailAddress((string.IsNullOrEmpty(sender) ? "DoNotReply@alarmNotification.com" : sender)),
                    Subject = $"Alarm Notification {data.TimeStamp}",
                    Body = $"Hello {reciever.NameFull},\r\n\r\n{data.Message}\r\nAlarm status changed from {data.LastAlarmStatus} to {data.AlarmStatus} at {data.TimeStamp}",
                    IsBodyHtml = false
                };
                mimeMsg.To.Add(new MimeMailAddress(reciever.EmailAddress));

                return mimeMsg;
            }
            catch (Exception)
            {
            }
            return null;
        }

        private async Task<bool> SendEmail(ConfigNotification settings, AbstractMailMessage mail, AlarmLogEntry alarm)
        {
            try
            {
                // Uses the SslMode and AuthenticationType that TestServer may have stored in the
                // configuration. Timeout is fixed at 1000 here and not taken from the
                // configuration.
                var client = new MimeMailer(settings.HostName, settings.PortNumber)
                {
                    User = settings.User,
                    Password = settings.EmailPassword,
                    Timeout = 1000,
                    SslType = settings.SslMode,
                    AuthenticationMode = settings.AuthenticationType
                };

                client.SendCompleted += ClientOnSendCompleted;

                await Task.Run(() =>
                {
                    client.SendMail(mail);
                }).ConfigureAwait(false);
                return true;
            }
            catch (Exception ex)
            {
                DiagnosticServices.Log(ex);
                // mail?.To keeps this log line from failing when GetFormattedMessage returned
                // null.
                DiagnosticServices.Log($"Alarm with Alarm log id {alarm.DataSetID} occurred at {alarm.TimeStamp}, Failed to send email to {mail?.To}");
                return false;
            }
        }
    }
}
