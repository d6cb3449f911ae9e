// Stand-in for SmtpSocketClient of the absent AegisImplicitMail library, written from its caller
// (006 EmailClient.DetectSslType): a real SMTP conversation over a TCP socket (greeting, EHLO, TLS
// as SslType says, AUTH, QUIT) that tells whether the settings work. A failure is reported through
// SendCompleted with the texts that 006 AIMErrorMessages matches.
using System;
using System.Collections.Generic;
using System.ComponentModel;
using System.IO;
using System.Net.Mail;
using System.Net.Security;
using System.Net.Sockets;
using System.Text;

namespace AegisImplicitMail
{
    public class SmtpSocketClient : IDisposable
    {
        internal const string AuthenticationFailed = "Authenticiation Failed";
        internal const string Base64NotSupported = "Service Does not support Base64 Encoding. Please check authentification type";
        internal const string GeneralError = "A general Error happened";
        internal const string IncorrectCredentials = "SMTP client authenticates but the username or password is incorrect";
        internal const string PlainTextNotSupported = "Service Does not support plain text Encoding. Please check authentification type";
        internal const string ProtocolError = "We couldn't connect to server, server is clossing";
        internal const string TimedOut = "A connection attempt failed because the connected party did not properly respond after a period of time";

        private TcpClient client;
        private Stream stream;
        private StreamReader reader;
        private readonly List<string> capabilities = new List<string>();

        public SmtpSocketClient(AbstractMailMessage mailMessage)
        {
            this.MailMessage = mailMessage;
        }

        public event AsyncCompletedEventHandler SendCompleted;

        public AbstractMailMessage MailMessage { get; set; }

        public string Host { get; set; }

        public int Port { get; set; } = 25;

        public string User { get; set; }

        public string Password { get; set; }

        /// <summary>Milliseconds for the connect and for each read or write.</summary>
        public int Timeout { get; set; } = 100000;

        public SslMode SslType { get; set; } = SslMode.Auto;

        /// <summary>
        /// The mechanism to use. When Invalid, TestConnection takes the one the server offers and
        /// leaves it here.
        /// </summary>
        public AuthenticationType AuthenticationMode { get; set; } = AuthenticationType.None;

        /// <summary>
        /// Connects, secures the connection as SslType says and logs in as AuthenticationMode says.
        /// Returns false after raising SendCompleted with the error when any step fails.
        /// </summary>
        public bool TestConnection()
        {
            try
            {
                this.Open();
                this.Authenticate();
                this.Send("QUIT");
                return true;
            }
            catch (Exception ex)
            {
                this.SendCompleted?.Invoke(this, new AsyncCompletedEventArgs(ToReported(ex), false, null));
                return false;
            }
            finally
            {
                this.Close();
            }
        }

        public void Dispose()
        {
            this.Close();
        }

        /// <summary>
        /// Whether the server's EHLO reply lists STARTTLS, asked over a plain connection. False when
        /// the server cannot be reached.
        /// </summary>
        internal bool OffersStartTls()
        {
            try
            {
                this.Open();
                this.Send("QUIT");
                return this.capabilities.Contains("STARTTLS");
            }
            catch (Exception)
            {
                return false;
            }
            finally
            {
                this.Close();
            }
        }

        private bool TlsFromStart =>
            this.SslType == SslMode.Explicit || this.SslType == SslMode.SslTls ||
            ((this.SslType == SslMode.Auto || this.SslType == SslMode.AutoDetect) && this.Port == 465);

        private void Open()
        {
            this.client = new TcpClient();
            IAsyncResult connecting = this.client.BeginConnect(this.Host, this.Port, null, null);
            if (!connecting.AsyncWaitHandle.WaitOne(this.Timeout))
            {
                throw new TimeoutException(TimedOut);
            }

            this.client.EndConnect(connecting);
            this.client.ReceiveTimeout = this.Timeout;
            this.client.SendTimeout = this.Timeout;
            this.SetStream(this.client.GetStream());
            if (this.TlsFromStart)
            {
                this.StartTls();
            }

            if (this.Read(out _) != 220)
            {
                throw new SmtpException(ProtocolError);
            }

            this.Hello();
            bool startTls = this.SslType == SslMode.Implicit ||
                (!this.TlsFromStart && this.SslType != SslMode.None && this.SslType != SslMode.Explicit &&
                 this.SslType != SslMode.SslTls && this.capabilities.Contains("STARTTLS"));
            if (startTls)
            {
                if (this.Send("STARTTLS") != 220)
                {
                    throw new SmtpException(ProtocolError);
                }

                this.StartTls();
                this.Hello();
            }
        }

        private void Hello()
        {
            List<string> lines;

            this.capabilities.Clear();
            if (this.Send("EHLO localhost", out lines) != 250)
            {
                if (this.Send("HELO localhost") != 250)
                {
                    throw new SmtpException(ProtocolError);
                }

                return;
            }

            // The first line greets; each further line names one extension, e.g. "AUTH LOGIN PLAIN".
            for (int i = 1; i < lines.Count; i++)
            {
                this.capabilities.Add(lines[i].ToUpperInvariant());
            }
        }

        private void StartTls()
        {
            var ssl = new SslStream(this.stream, false);
            try
            {
                ssl.AuthenticateAsClient(this.Host);
            }
            catch (Exception ex)
            {
                throw new SmtpException(ProtocolError, ex);
            }

            this.SetStream(ssl);
        }

        private void Authenticate()
        {
            if (this.AuthenticationMode == AuthenticationType.Invalid)
            {
                string auth = this.capabilities.Find(c => c.StartsWith("AUTH", StringComparison.Ordinal)) ?? string.Empty;
                this.AuthenticationMode = auth.Contains("LOGIN") ? AuthenticationType.Login
                    : auth.Contains("PLAIN") ? AuthenticationType.Plain
                    : AuthenticationType.None;
            }

            int code;
            switch (this.AuthenticationMode)
            {
            case AuthenticationType.Login:
                code = this.Send("AUTH LOGIN");
                if (code != 334)
                {
                    throw new SmtpException(IsNotSupported(code) ? Base64NotSupported : AuthenticationFailed);
                }

                if (this.Send(ToBase64(this.User)) != 334)
                {
                    throw new SmtpException(AuthenticationFailed);
                }

                code = this.Send(ToBase64(this.Password));
                break;

            case AuthenticationType.Plain:
                code = this.Send("AUTH PLAIN " + ToBase64("\0" + this.User + "\0" + this.Password));
                if (IsNotSupported(code))
                {
                    throw new SmtpException(PlainTextNotSupported);
                }

                break;

            default:
                return;
            }

            if (code == 535)
            {
                throw new SmtpException(IncorrectCredentials);
            }

            if (code != 235)
            {
                throw new SmtpException(AuthenticationFailed);
            }
        }

        private int Send(string command)
        {
            return this.Send(command, out _);
        }

        private int Send(string command, out List<string> lines)
        {
            byte[] bytes = Encoding.ASCII.GetBytes(command + "\r\n");
            this.stream.Write(bytes, 0, bytes.Length);
            this.stream.Flush();
            return this.Read(out lines);
        }

        /// <summary>
        /// Reads one reply, all its "250-" continuation lines included, and returns its code. A
        /// closed connection or a reply that is not SMTP is a protocol error.
        /// </summary>
        private int Read(out List<string> lines)
        {
            string line;
            int code;

            lines = new List<string>();
            do
            {
                line = this.reader.ReadLine();
                if (line == null || line.Length < 3 || !int.TryParse(line.Substring(0, 3), out code))
                {
                    throw new SmtpException(ProtocolError);
                }

                lines.Add(line.Length > 4 ? line.Substring(4) : string.Empty);
            }
            while (line.Length > 3 && line[3] == '-');

            if (code == 421)
            {
                throw new SmtpException(ProtocolError);
            }

            return code;
        }

        private void SetStream(Stream newStream)
        {
            this.stream = newStream;
            this.reader = new StreamReader(newStream, Encoding.ASCII, false, 1);
        }

        private void Close()
        {
            this.reader = null;
            this.stream?.Dispose();
            this.stream = null;
            this.client?.Close();
            this.client = null;
        }

        private static bool IsNotSupported(int code)
        {
            return code == 500 || code == 501 || code == 502 || code == 504;
        }

        private static string ToBase64(string text)
        {
            return Convert.ToBase64String(Encoding.UTF8.GetBytes(text ?? string.Empty));
        }

        /// <summary>
        /// Socket time-outs are reported with the wording that 006 looks for; other socket errors
        /// keep their own text.
        /// </summary>
        private static Exception ToReported(Exception ex)
        {
            var socketError = (ex as SocketException) ?? (ex.InnerException as SocketException);
            if (socketError != null && socketError.SocketErrorCode == SocketError.TimedOut)
            {
                return new TimeoutException(TimedOut, ex);
            }

            if (ex is IOException)
            {
                return new SmtpException(ProtocolError, ex);
            }

            return ex;
        }
    }
}
