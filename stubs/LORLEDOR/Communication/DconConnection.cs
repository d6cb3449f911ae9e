// Stands in for the DCON transport of the absent LORLEDOR.Communication library, written from the
// connection settings 005 gives it ("IPAddress", "Port", "Com Port", "HOST OK BROADCAST ENABLED",
// "HOST OK FREQUENCY"): ICP DAS modules reached over TCP or a serial port. A request is the command
// text, an optional checksum (two hex digits of the byte sum) and CR; the reply ends with CR.
using System;
using System.Collections.Generic;
using System.Globalization;
using System.IO;
using System.IO.Ports;
using System.Linq;
using System.Net.Sockets;
using System.Text;
using System.Threading;
using LORLEDOR.Core;
using LORLEDOR.DataStructures;

namespace LORLEDOR.Communication
{
    public class DconConnection : CommunicationConnection
    {
        public const string IPAddressSettingKey = "IPAddress";
        public const string PortSettingKey = "Port";
        public const string ComPortSettingKey = "Com Port";
        public const string BaudRateSettingKey = "Baud Rate";
        public const string ChecksumSettingKey = "Checksum";
        public const string TimeoutSettingKey = "Timeout";
        public const string HostOkEnabledSettingKey = "HOST OK BROADCAST ENABLED";
        public const string HostOkFrequencySettingKey = "HOST OK FREQUENCY";
        public const int DefaultPort = 10001;

        private readonly object ioLock = new object();
        private TcpClient tcpClient;
        private SerialPort serialPort;
        private Stream stream;
        private Timer hostOkTimer;
        private System.Collections.Concurrent.BlockingCollection<int> received;

        public bool ChecksumEnabled { get; set; }

        /// <summary>
        /// How long a reply may take, in milliseconds.
        /// </summary>
        public int Timeout { get; set; } = 1000;

        public int BaudRate { get; set; } = 9600;

        public override bool LoadConnection(ConnectionTypes type, IEnumerable<KeyValuePair<string, string>> settings)
        {
            if (type != ConnectionTypes.DCON_TCP && type != ConnectionTypes.DCON_SERIAL)
            {
                return false;
            }

            var list = (settings ?? Enumerable.Empty<KeyValuePair<string, string>>()).ToList();
            Func<string, string> get = key => list.LastOrDefault(s => string.Equals(s.Key, key, StringComparison.OrdinalIgnoreCase)).Value;

            ConnectionStructure.ConnectionType = type;
            ConnectionStructure.Settings = list;
            if (type == ConnectionTypes.DCON_TCP)
            {
                int port;
                ConnectionStructure.IPAddress = get(IPAddressSettingKey);
                ConnectionStructure.Port = int.TryParse(get(PortSettingKey), out port) ? port.ToString() : DefaultPort.ToString();
                if (string.IsNullOrEmpty(ConnectionStructure.IPAddress))
                {
                    return false;
                }
            }
            else
            {
                int baud;
                ConnectionStructure.ComPort = get(ComPortSettingKey);
                if (int.TryParse(get(BaudRateSettingKey), out baud))
                {
                    BaudRate = baud;
                }
                if (string.IsNullOrEmpty(ConnectionStructure.ComPort))
                {
                    return false;
                }
            }

            bool flag;
            int number;
            ChecksumEnabled = bool.TryParse(get(ChecksumSettingKey), out flag) && flag;
            if (int.TryParse(get(TimeoutSettingKey), out number) && number > 0)
            {
                Timeout = number;
            }

            // The host watchdog is kept alive by a "~**" broadcast every HOST OK FREQUENCY seconds.
            hostOkTimer?.Dispose();
            hostOkTimer = null;
            if (bool.TryParse(get(HostOkEnabledSettingKey), out flag) && flag)
            {
                int seconds = int.TryParse(get(HostOkFrequencySettingKey), out number) && number > 0 ? number : 10;
                hostOkTimer = new Timer(_ => { try { Send("~**"); } catch (Exception) { } }, null, seconds * 1000, seconds * 1000);
            }
            return true;
        }

        public override void Connect()
        {
            lock (ioLock)
            {
                if (stream != null)
                {
                    return;
                }

                if (ConnectionStructure.ConnectionType == ConnectionTypes.DCON_TCP)
                {
                    tcpClient = new TcpClient();
                    tcpClient.Connect(ConnectionStructure.IPAddress, int.Parse(ConnectionStructure.Port));
                    tcpClient.NoDelay = true;
                    stream = tcpClient.GetStream();
                }
                else
                {
                    string portName = GetPortName(ConnectionStructure.ComPort);
                    serialPort = new SerialPort(portName, BaudRate, Parity.None, 8, StopBits.One);
                    try
                    {
                        serialPort.Open();
                        stream = serialPort.BaseStream;
                    }
                    catch (IOException) when (Environment.OSVersion.Platform == PlatformID.Unix && File.Exists(portName))
                    {
                        // Mono sets the modem lines on opening, which a pseudo terminal (a socat
                        // link) refuses; such a port is used as the plain file it is.
                        serialPort.Dispose();
                        serialPort = null;
                        stream = new FileStream(portName, FileMode.Open, FileAccess.ReadWrite, FileShare.ReadWrite, 1);
                    }
                }

                // Replies are gathered by a reader of their own, so a reply that does not come
                // costs only the wait for it.
                var bytes = new System.Collections.Concurrent.BlockingCollection<int>();
                Stream source = stream;
                received = bytes;
                new Thread(() =>
                {
                    var buffer = new byte[256];
                    try
                    {
                        int count;
                        while ((count = source.Read(buffer, 0, buffer.Length)) > 0)
                        {
                            for (int i = 0; i < count; i++) bytes.Add(buffer[i]);
                        }
                    }
                    catch (Exception)
                    {
                    }
                    bytes.Add(-1);
                }) { IsBackground = true, Name = "DCON reader" }.Start();
            }
        }

        /// <summary>
        /// "COMn" as the port name; off Windows a "COMn" file in the working folder (a socat pty
        /// link) is opened by its full path.
        /// </summary>
        public static string GetPortName(string comPort)
        {
            if (Environment.OSVersion.Platform == PlatformID.Unix && File.Exists(comPort))
            {
                return Path.GetFullPath(comPort);
            }
            return comPort;
        }

        public override void TerminateConnection()
        {
            lock (ioLock)
            {
                try { stream?.Dispose(); } catch (Exception) { }
                try { serialPort?.Dispose(); } catch (Exception) { }
                try { tcpClient?.Close(); } catch (Exception) { }
                stream = null;
                serialPort = null;
                tcpClient = null;
                received = null;
            }
        }

        public override void Dispose()
        {
            hostOkTimer?.Dispose();
            base.Dispose();
        }

        /// <summary>
        /// The command with its checksum, when checksums are on.
        /// </summary>
        public static string Frame(string command, bool checksum)
        {
            return checksum ? command + Checksum(command) : command;
        }

        /// <summary>
        /// Two upper-case hex digits of the byte sum of the text.
        /// </summary>
        public static string Checksum(string text)
        {
            int sum = Encoding.ASCII.GetBytes(text).Sum(b => (int)b);
            return (sum & 0xFF).ToString("X2");
        }

        /// <summary>
        /// Sends a command that has no reply.
        /// </summary>
        public void Send(string command)
        {
            lock (ioLock)
            {
                Connect();
                Write(command);
            }
        }

        /// <summary>
        /// Sends a command and returns the reply without checksum and CR, or null when none comes
        /// in time or its checksum is wrong. A broken link is dropped and reopened on the next call.
        /// </summary>
        public string Query(string command)
        {
            lock (ioLock)
            {
                try
                {
                    Connect();
                    Write(command);
                    string reply = ReadLine();
                    if (reply == null || !ChecksumEnabled)
                    {
                        return reply;
                    }
                    if (reply.Length < 3 || !string.Equals(Checksum(reply.Substring(0, reply.Length - 2)), reply.Substring(reply.Length - 2), StringComparison.OrdinalIgnoreCase))
                    {
                        return null;
                    }
                    return reply.Substring(0, reply.Length - 2);
                }
                catch (Exception ex) when (ex is IOException || ex is SocketException || ex is InvalidOperationException || ex is UnauthorizedAccessException)
                {
                    TerminateConnection();
                    return null;
                }
            }
        }

        private void Write(string command)
        {
            // What is left of an earlier, late reply is dropped.
            int stale;
            while (received.TryTake(out stale))
            {
                if (stale < 0)
                {
                    throw new IOException("The module closed the connection.");
                }
            }

            byte[] bytes = Encoding.ASCII.GetBytes(Frame(command, ChecksumEnabled) + "\r");
            stream.Write(bytes, 0, bytes.Length);
            stream.Flush();
        }

        private string ReadLine()
        {
            var text = new StringBuilder();
            DateTime deadline = DateTime.UtcNow.AddMilliseconds(Timeout);
            int next;
            while (received.TryTake(out next, Math.Max(0, (int)(deadline - DateTime.UtcNow).TotalMilliseconds)))
            {
                if (next < 0)
                {
                    throw new IOException("The module closed the connection.");
                }
                if (next == '\r')
                {
                    return text.ToString();
                }
                text.Append((char)next);
            }
            return null;
        }
    }
}
