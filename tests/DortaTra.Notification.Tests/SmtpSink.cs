/*
 * Runs a loopback SMTP server on its own background thread so mail clients can be tested without a
 * real server. The constructor starts the listener on a port the operating system picks, reads
 * that port back, and starts Serve. Serve accepts one connection at a time and hands its stream to
 * Talk. Talk answers each command with a fixed reply and adds each DATA body to Messages, which
 * tests read with TryTake. Dispose stops the listener, which ends the accept loop.
 */
using System;
using System.Collections.Concurrent;
using System.IO;
using System.Net;
using System.Net.Sockets;
using System.Text;
using System.Threading;

namespace DortaTra.Notification.Tests
{
    /// <summary>
    /// A minimal SMTP server on 127.0.0.1 (a free port): greets, answers EHLO/HELO, MAIL, RCPT,
    /// RSET, NOOP, DATA and QUIT, and keeps the text of every message it receives.
    /// </summary>
    public sealed class SmtpSink : IDisposable
    {
        /// <summary>
        /// Port 0 lets the operating system pick a free port.
        /// </summary>
        private readonly TcpListener listener = new TcpListener(IPAddress.Loopback, 0);
        private readonly Thread thread;

        public SmtpSink()
        {
            listener.Start();
            Port = ((IPEndPoint)listener.LocalEndpoint).Port;
            // A background thread does not keep the test process alive if Dispose is never
            // reached.
            thread = new Thread(Serve) { IsBackground = true };
            thread.Start();
        }

        public int Port { get; }

        public BlockingCollection<string> Messages { get; } = new BlockingCollection<string>();

        private void Serve()
        {
            // Stopping the listener makes AcceptTcpClient throw, and the exceptions caught below
            // end the thread quietly.
            try
            {
                while (true)
                {
                    using (TcpClient client = listener.AcceptTcpClient())
                    {
                        // A client that drops the connection only ends that conversation; the loop
                        // goes on to the next one.
                        try { Talk(client.GetStream()); } catch (IOException) { }
                    }
                }
            }
            catch (SocketException) { }
            catch (ObjectDisposedException) { }
            catch (InvalidOperationException) { }
        }

        private void Talk(NetworkStream stream)
        {
            var reader = new StreamReader(stream, Encoding.ASCII);
            var writer = new StreamWriter(stream, Encoding.ASCII) { NewLine = "\r\n", AutoFlush = true };
            writer.WriteLine("220 localhost test sink");
            string line;
            while ((line = reader.ReadLine()) != null)
            {
                // Only the first four characters, upper-cased, are compared, so "MAIL FROM:<...>"
                // matches MAIL; shorter lines fall to the default reply.
                string verb = line.Length >= 4 ? line.Substring(0, 4).ToUpperInvariant() : line.ToUpperInvariant();
                switch (verb)
                {
                case "EHLO":
                    // In the multi-line EHLO reply, every line but the last uses "250-".
                    writer.WriteLine("250-localhost");
                    writer.WriteLine("250 8BITMIME");
                    break;
                case "HELO": case "MAIL": case "RCPT": case "RSET": case "NOOP":
                    writer.WriteLine("250 OK");
                    break;
                case "DATA":
                    writer.WriteLine("354 End with <CRLF>.<CRLF>");
                    var text = new StringBuilder();
                    // Reads up to the line holding a lone dot, or stops at the end of the stream.
                    while ((line = reader.ReadLine()) != null && line != ".")
                    {
                        // Undoes dot-stuffing: a line sent with a doubled leading dot is kept with
                        // one dot, and each kept line ends in CRLF.
                        text.Append(line.StartsWith("..") ? line.Substring(1) : line).Append("\r\n");
                    }
                    Messages.Add(text.ToString());
                    writer.WriteLine("250 Queued");
                    break;
                case "QUIT":
                    writer.WriteLine("221 Bye");
                    // QUIT ends Talk, and the using in Serve then closes the connection.
                    return;
                default:
                    writer.WriteLine("502 Not implemented");
                    break;
                }
            }
        }

        public void Dispose()
        {
            listener.Stop();
        }
    }
}
