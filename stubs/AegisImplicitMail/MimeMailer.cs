// Stand-in for MimeMailer of the absent AegisImplicitMail library, written from its callers in 006
// (EmailClient): sends a message through System.Net.Mail.SmtpClient over a real socket and reports
// the outcome through SendCompleted. System.Net.Mail speaks STARTTLS only, so the modes that want
// TLS from the first byte (Explicit, SslTls, Auto on port 465) are sent with STARTTLS and fail
// against a server that does not offer it.
using System;
using System.ComponentModel;
using System.Net;
using System.Net.Mail;
using System.Runtime.ExceptionServices;

namespace AegisImplicitMail
{
    public class MimeMailer
    {
        public MimeMailer()
        {
        }

        public MimeMailer(string host, int port)
        {
            this.Host = host;
            this.Port = port;
        }

        /// <summary>Raised after every SendMail, with the error when the send failed.</summary>
        public event AsyncCompletedEventHandler SendCompleted;

        public string Host { get; set; }

        public int Port { get; set; } = 25;

        public string User { get; set; }

        public string Password { get; set; }

        /// <summary>Milliseconds.</summary>
        public int Timeout { get; set; } = 100000;

        public SslMode SslType { get; set; } = SslMode.Auto;

        public AuthenticationType AuthenticationMode { get; set; } = AuthenticationType.None;

        /// <summary>The message last given to SendMail.</summary>
        public AbstractMailMessage MailMessage { get; private set; }

        /// <summary>
        /// Sends the message, raises SendCompleted, then throws the error if the send failed.
        /// </summary>
        public void SendMail(AbstractMailMessage mailMessage)
        {
            Exception error = null;

            this.MailMessage = mailMessage;
            try
            {
                using (var message = new MailMessage())
                using (var client = new SmtpClient(this.Host, this.Port))
                {
                    message.From = mailMessage.From;
                    message.Sender = mailMessage.Sender;
                    foreach (MimeMailAddress address in mailMessage.To)
                    {
                        message.To.Add(address);
                    }

                    message.Subject = mailMessage.Subject;
                    message.Body = mailMessage.Body;
                    message.IsBodyHtml = mailMessage.IsBodyHtml;

                    client.Timeout = this.Timeout;
                    client.EnableSsl = this.UsesTls();
                    if (this.AuthenticationMode != AuthenticationType.None && !string.IsNullOrEmpty(this.User))
                    {
                        client.Credentials = new NetworkCredential(this.User, this.Password);
                    }

                    client.Send(message);
                }
            }
            catch (Exception ex)
            {
                error = ex;
            }

            this.SendCompleted?.Invoke(this, new AsyncCompletedEventArgs(error, false, null));
            if (error != null)
            {
                ExceptionDispatchInfo.Capture(error).Throw();
            }
        }

        private bool UsesTls()
        {
            switch (this.SslType)
            {
            case SslMode.None:
                return false;
            case SslMode.Auto:
            case SslMode.AutoDetect:
            case SslMode.StartTlsWhenAvailable:
                if (this.SslType != SslMode.StartTlsWhenAvailable && this.Port == 465)
                {
                    return true;
                }

                var probe = new SmtpSocketClient(null) { Host = this.Host, Port = this.Port, Timeout = this.Timeout, SslType = SslMode.None };
                return probe.OffersStartTls();
            default:
                return true;
            }
        }
    }
}
