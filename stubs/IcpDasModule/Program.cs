// Stand-in for ICP DAS I-7017 (8 analog inputs, mA) and I-7045 (16 relay outputs) modules on one
// DCON bus, for trying the DCON collection without hardware. It answers from its own state:
// the analog inputs drift over time, the relays keep what is written, the host watchdog trips
// when "~**" stops coming. Framing: command [2 hex checksum] CR, reply [checksum] CR.
//   IcpDasModule.exe [port]             TCP on 127.0.0.1 (port from App.config when omitted)
//   IcpDasModule.exe --serial PATH      a serial port, e.g. the device side of a socat pty pair
using System;
using System.Configuration;
using System.Globalization;
using System.IO;
using System.IO.Ports;
using System.Linq;
using System.Net;
using System.Net.Sockets;
using System.Text;
using System.Threading;

namespace IcpDasModule
{
    public class Program
    {
        public static int Main(string[] args)
        {
            var bus = new DconBus(Setting("Address7017", "01"), Setting("Address7045", "02"));
            if (args.Length >= 2 && args[0] == "--serial")
            {
                string path = File.Exists(args[1]) ? Path.GetFullPath(args[1]) : args[1];
                Console.WriteLine("ICP DAS stand-in: 7017 at {0}, 7045 at {1} on {2}", bus.Address7017, bus.Address7045, path);
                var port = new SerialPort(path, 9600, Parity.None, 8, StopBits.One);
                try
                {
                    port.Open();
                    bus.Serve(port.BaseStream);
                }
                catch (IOException) when (Environment.OSVersion.Platform == PlatformID.Unix && File.Exists(path))
                {
                    // Mono sets the modem lines on opening, which a pseudo terminal refuses: the
                    // socat link is served as the plain file it is.
                    using (var stream = new FileStream(path, FileMode.Open, FileAccess.ReadWrite, FileShare.ReadWrite, 1))
                    {
                        bus.Serve(stream);
                    }
                }
                return 0;
            }

            int tcpPort = args.Length > 0 ? int.Parse(args[0]) : int.Parse(Setting("Port", "10001"));
            var listener = new TcpListener(IPAddress.Loopback, tcpPort);
            listener.Start();
            Console.WriteLine("ICP DAS stand-in: 7017 at {0}, 7045 at {1} on 127.0.0.1:{2}", bus.Address7017, bus.Address7045, ((IPEndPoint)listener.LocalEndpoint).Port);
            while (true)
            {
                TcpClient client = listener.AcceptTcpClient();
                new Thread(() => { using (client) { try { bus.Serve(client.GetStream()); } catch (IOException) { } } }) { IsBackground = true }.Start();
            }
        }

        private static string Setting(string key, string fallback)
        {
            return ConfigurationManager.AppSettings[key] ?? fallback;
        }
    }

    /// <summary>
    /// The two modules and the DCON commands they answer.
    /// </summary>
    public class DconBus
    {
        private readonly object stateLock = new object();
        private readonly DateTime started = DateTime.UtcNow;

        // 7017: type code 0D (+/-20 mA), 9600 baud (06), format bits (0 engineering, 2 hex 2's complement; 0x40 checksum).
        private string type7017 = "0D";
        private int flags7017 = 0x00;

        // 7045: outputs, power-on and safe values, host watchdog.
        private int outputs, powerOn, safe;
        private int flags7045 = 0x00;
        private bool watchdogEnabled;
        private int watchdogTenths = 250;
        private bool watchdogTripped;
        private DateTime lastHostOk = DateTime.UtcNow;

        public DconBus(string address7017, string address7045)
        {
            Address7017 = address7017.ToUpperInvariant();
            Address7045 = address7045.ToUpperInvariant();
            outputs = powerOn;
        }

        public string Address7017 { get; }

        public string Address7045 { get; }

        /// <summary>
        /// Reads commands up to CR and writes each reply; ends when the stream does.
        /// </summary>
        public void Serve(Stream stream)
        {
            var line = new StringBuilder();
            var buffer = new byte[256];
            int read;
            while ((read = stream.Read(buffer, 0, buffer.Length)) > 0)
            {
                for (int i = 0; i < read; i++)
                {
                    char c = (char)buffer[i];
                    if (c == '\n')
                    {
                        continue;
                    }
                    if (c != '\r')
                    {
                        line.Append(c);
                        continue;
                    }
                    string reply = Answer(line.ToString());
                    line.Clear();
                    if (reply != null)
                    {
                        byte[] bytes = Encoding.ASCII.GetBytes(reply + "\r");
                        stream.Write(bytes, 0, bytes.Length);
                        stream.Flush();
                    }
                }
            }
        }

        /// <summary>
        /// The reply to one command (without CR), or null when no module answers it.
        /// </summary>
        public string Answer(string request)
        {
            lock (stateLock)
            {
                CheckWatchdog();
                if (request == "~**")
                {
                    lastHostOk = DateTime.UtcNow;
                    return null;
                }
                if (request.Length < 3)
                {
                    return null;
                }

                string address = request.Substring(1, 2).ToUpperInvariant();
                int flags;
                if (address == Address7017) flags = flags7017;
                else if (address == Address7045) flags = flags7045;
                else return null;

                bool checksum = (flags & 0x40) != 0;
                if (checksum)
                {
                    if (request.Length < 5 || !string.Equals(Checksum(request.Substring(0, request.Length - 2)), request.Substring(request.Length - 2), StringComparison.OrdinalIgnoreCase))
                    {
                        return null;
                    }
                    request = request.Substring(0, request.Length - 2);
                }

                string reply = address == Address7017 ? Answer7017(request, address) : Answer7045(request, address);
                reply = reply ?? "?" + address;
                return checksum ? reply + Checksum(reply) : reply;
            }
        }

        public static string Checksum(string text)
        {
            return (Encoding.ASCII.GetBytes(text).Sum(b => (int)b) & 0xFF).ToString("X2");
        }

        private string Answer7017(string request, string address)
        {
            string rest = request.Substring(3);
            switch (request[0])
            {
                case '#':
                    if (rest.Length == 0)
                    {
                        return ">" + string.Concat(Enumerable.Range(0, 8).Select(Reading));
                    }
                    int channel;
                    return rest.Length == 1 && int.TryParse(rest, out channel) && channel < 8 ? ">" + Reading(channel) : null;
                case '$':
                    if (rest == "M") return "!" + address + "7017";
                    if (rest == "2") return "!" + address + type7017 + "06" + flags7017.ToString("X2");
                    if (rest == "F") return "!" + address + "A2.0";
                    return null;
                case '%':
                    // %AANNTTCCFF: the address stays; type code and format are taken.
                    if (rest.Length != 8 || rest.Substring(0, 2) != address) return null;
                    type7017 = rest.Substring(2, 2).ToUpperInvariant();
                    flags7017 = Convert.ToInt32(rest.Substring(6, 2), 16);
                    return "!" + address;
                default:
                    return null;
            }
        }

        /// <summary>
        /// Input N in mA, drifting between 4 and 20 mA, in the configured format.
        /// </summary>
        public double Milliamps(int channel)
        {
            double seconds = (DateTime.UtcNow - started).TotalSeconds;
            return 12 + 7.5 * Math.Sin(seconds / 20.0 + channel * 0.8);
        }

        private string Reading(int channel)
        {
            double value = Milliamps(channel);
            if ((flags7017 & 0x03) == 2)
            {
                return ((short)Math.Round(value / 20.0 * 32767)).ToString("X4");
            }
            return (value < 0 ? "-" : "+") + Math.Abs(value).ToString("00.000", CultureInfo.InvariantCulture);
        }

        private string Answer7045(string request, string address)
        {
            string rest = request.Substring(3);
            switch (request[0])
            {
                case '@':
                    if (rest.Length == 0) return ">" + outputs.ToString("X4");
                    int value;
                    if (rest.Length != 4 || !int.TryParse(rest, NumberStyles.HexNumber, CultureInfo.InvariantCulture, out value)) return null;
                    // In the watchdog's safe state the outputs are held until the status is reset.
                    if (watchdogTripped) return "!";
                    outputs = value;
                    return ">";
                case '$':
                    if (rest == "M") return "!" + address + "7045";
                    if (rest == "2") return "!" + address + "4006" + flags7045.ToString("X2");
                    if (rest == "F") return "!" + address + "A1.0";
                    return null;
                case '~':
                    if (rest == "0") return "!" + address + (watchdogTripped ? "04" : "00");
                    if (rest == "1") { watchdogTripped = false; lastHostOk = DateTime.UtcNow; return "!" + address; }
                    if (rest == "2") return "!" + address + (watchdogEnabled ? "1" : "0") + watchdogTenths.ToString("X2");
                    if (rest.Length == 4 && rest[0] == '3' && (rest[1] == '0' || rest[1] == '1'))
                    {
                        watchdogEnabled = rest[1] == '1';
                        watchdogTenths = Convert.ToInt32(rest.Substring(2), 16);
                        lastHostOk = DateTime.UtcNow;
                        return "!" + address;
                    }
                    if (rest == "4P") return "!" + address + powerOn.ToString("X4");
                    if (rest == "4S") return "!" + address + safe.ToString("X4");
                    if (rest == "5P") { powerOn = outputs; return "!" + address; }
                    if (rest == "5S") { safe = outputs; return "!" + address; }
                    return null;
                default:
                    return null;
            }
        }

        private void CheckWatchdog()
        {
            if (watchdogEnabled && !watchdogTripped && (DateTime.UtcNow - lastHostOk).TotalMilliseconds > watchdogTenths * 100)
            {
                watchdogTripped = true;
                outputs = safe;
            }
        }
    }
}
