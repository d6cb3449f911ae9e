// Stands in for an ApexZ particle counter: the program. Serves the instrument's JSON websocket on
// 127.0.0.1:<port>, answers discovery datagrams on the same UDP port, samples while started.
//   ApexZInstrument.exe [--port 8181] [--firmware 2.40.000] [--sample-time 10] [--history 0]
//                       [--users-enabled] [--name NAME]
using System;
using System.Collections.Concurrent;
using System.Globalization;
using System.IO;
using System.Net;
using System.Net.Sockets;
using System.Net.WebSockets;
using System.Text;
using System.Threading;
using System.Threading.Tasks;
using Newtonsoft.Json;
using Newtonsoft.Json.Linq;

namespace ApexZInstrument
{
    /// <summary>
    /// Parses the options, rejects firmware not starting with 1. or 2. (exit code 2), builds an
    /// InstrumentState and runs an InstrumentServer until Ctrl+C. The server accepts loopback TCP
    /// clients and does the websocket upgrade itself. For each whole text message it passes the
    /// JSON command to InstrumentState.Handle with that client's Session, then sends one reply
    /// echoing the request id. SampleTaken and StatusChanged events are broadcast to every client,
    /// as is a status every ten seconds from a clock loop that calls Tick every 200 ms. Each socket
    /// has a one-slot semaphore, so replies and broadcasts are sent one at a time. UDP datagrams
    /// reading APEXZ_DISCOVER get the state's Info JSON.
    /// </summary>
    public class Program
    {
        public static int Main(string[] args)
        {
            var port = 8181;
            var firmware = "2.40.000";
            var sampleTime = 10;
            var history = 0;
            var usersEnabled = false;
            string name = null;
            for (var i = 0; i < args.Length; i++)
            {
                string Next() => i + 1 < args.Length ? args[++i] : throw new ArgumentException("A value is missing after " + args[i] + ".");
                switch (args[i])
                {
                    case "--port": port = int.Parse(Next(), CultureInfo.InvariantCulture); break;
                    case "--firmware": firmware = Next(); break;
                    case "--sample-time": sampleTime = int.Parse(Next(), CultureInfo.InvariantCulture); break;
                    case "--history": history = int.Parse(Next(), CultureInfo.InvariantCulture); break;
                    case "--users-enabled": usersEnabled = true; break;
                    case "--name": name = Next(); break;
                    default:
                        Console.Error.WriteLine("Usage: ApexZInstrument.exe [--port 8181] [--firmware 2.40.000] [--sample-time 10] [--history 0] [--users-enabled] [--name NAME]");
                        return 2;
                }
            }
            if (!(firmware.StartsWith("1.", StringComparison.Ordinal) || firmware.StartsWith("2.", StringComparison.Ordinal)))
            {
                Console.Error.WriteLine("Firmware must be 1.xx.xxx or 2.xx.xxx.");
                return 2;
            }

            var state = new InstrumentState(firmware, port, sampleTime) { UsersEnabled = usersEnabled };
            if (name != null) state.Name = name;
            if (history > 0) state.FillHistory(history);

            using (var server = new InstrumentServer(state))
            {
                server.Start();
                Console.WriteLine($"ApexZ instrument {state.Name} (firmware {firmware}) on ws://127.0.0.1:{port}/ ; press Ctrl+C to stop.");
                var stop = new ManualResetEventSlim();
                Console.CancelKeyPress += (s, e) => { e.Cancel = true; stop.Set(); };
                stop.Wait();
            }
            return 0;
        }
    }

    /// <summary>
    /// The websocket server, the discovery responder and the sampling clock of one instrument.
    /// </summary>
    public class InstrumentServer : IDisposable
    {
        private readonly InstrumentState state;
        private readonly TcpListener listener;
        private readonly ConcurrentDictionary<WebSocket, SemaphoreSlim> sockets = new ConcurrentDictionary<WebSocket, SemaphoreSlim>();
        private readonly CancellationTokenSource stopping = new CancellationTokenSource();
        private UdpClient discovery;

        public InstrumentServer(InstrumentState state)
        {
            this.state = state;
            listener = new TcpListener(IPAddress.Loopback, state.Port);
            state.SampleTaken += sample => Broadcast("newData", sample);
            state.StatusChanged += () => Broadcast("newStatus", state.Status());
        }

        public void Start()
        {
            listener.Start();
            discovery = new UdpClient(new IPEndPoint(IPAddress.Loopback, state.Port));
            Task.Run(AcceptLoop);
            Task.Run(DiscoveryLoop);
            Task.Run(ClockLoop);
        }

        private async Task AcceptLoop()
        {
            while (!stopping.IsCancellationRequested)
            {
                TcpClient client;
                try
                {
                    client = await listener.AcceptTcpClientAsync().ConfigureAwait(false);
                }
                catch (Exception)
                {
                    return;
                }
                var _ = Task.Run(() => Serve(client));
            }
        }

        /// <summary>
        /// Reads the HTTP upgrade request and answers 101 with the key's accept hash (RFC 6455);
        /// anything else gets 400. Null when the client is not a websocket client.
        /// </summary>
        private static async Task<WebSocket> Handshake(TcpClient client)
        {
            var stream = client.GetStream();
            var request = new StringBuilder();
            var one = new byte[1];
            while (!request.ToString().EndsWith("\r\n\r\n", StringComparison.Ordinal))
            {
                if (await stream.ReadAsync(one, 0, 1).ConfigureAwait(false) == 0 || request.Length > 16384)
                    return null;
                request.Append((char)one[0]);
            }
            string key = null;
            var upgrade = false;
            foreach (var line in request.ToString().Split(new[] { "\r\n" }, StringSplitOptions.RemoveEmptyEntries))
            {
                var colon = line.IndexOf(':');
                if (colon < 0) continue;
                var name = line.Substring(0, colon).Trim();
                var value = line.Substring(colon + 1).Trim();
                if (name.Equals("Sec-WebSocket-Key", StringComparison.OrdinalIgnoreCase)) key = value;
                if (name.Equals("Upgrade", StringComparison.OrdinalIgnoreCase)) upgrade = value.Equals("websocket", StringComparison.OrdinalIgnoreCase);
            }
            string answer;
            if (key == null || !upgrade)
                answer = "HTTP/1.1 400 Bad Request\r\nContent-Length: 0\r\nConnection: close\r\n\r\n";
            else
            {
                string accept;
                using (var sha1 = System.Security.Cryptography.SHA1.Create())
                    accept = Convert.ToBase64String(sha1.ComputeHash(Encoding.ASCII.GetBytes(key + "258EAFA5-E914-47DA-95CA-C5AB0DC85B11")));
                answer = "HTTP/1.1 101 Switching Protocols\r\nUpgrade: websocket\r\nConnection: Upgrade\r\nSec-WebSocket-Accept: " + accept + "\r\n\r\n";
            }
            var bytes = Encoding.ASCII.GetBytes(answer);
            await stream.WriteAsync(bytes, 0, bytes.Length).ConfigureAwait(false);
            if (key == null || !upgrade)
                return null;
            return WebSocketProtocol.CreateFromStream(stream, true, null, TimeSpan.FromSeconds(30));
        }

        private async Task Serve(TcpClient client)
        {
            WebSocket socket;
            try
            {
                socket = await Handshake(client).ConfigureAwait(false);
            }
            catch (Exception)
            {
                socket = null;
            }
            if (socket == null)
            {
                client.Close();
                return;
            }
            var session = new Session();
            sockets[socket] = new SemaphoreSlim(1, 1);
            var buffer = new byte[65536];
            try
            {
                while (socket.State == WebSocketState.Open && !stopping.IsCancellationRequested)
                {
                    string text;
                    using (var message = new MemoryStream())
                    {
                        WebSocketReceiveResult result;
                        do
                        {
                            result = await socket.ReceiveAsync(new ArraySegment<byte>(buffer), stopping.Token).ConfigureAwait(false);
                            if (result.MessageType == WebSocketMessageType.Close)
                            {
                                await socket.CloseOutputAsync(WebSocketCloseStatus.NormalClosure, "bye", CancellationToken.None).ConfigureAwait(false);
                                return;
                            }
                            message.Write(buffer, 0, result.Count);
                        } while (!result.EndOfMessage);
                        text = Encoding.UTF8.GetString(message.ToArray());
                    }
                    await Send(socket, Answer(text, session)).ConfigureAwait(false);
                }
            }
            catch (Exception)
            {
                // A dropped client ends its session.
            }
            finally
            {
                session.Closed = true;
                sockets.TryRemove(socket, out _);
                socket.Dispose();
                client.Close();
            }
        }

        /// <summary>
        /// One request in, one reply out: {"id","command","args"} → {"id","command","success","error","data"}.
        /// </summary>
        private string Answer(string text, Session session)
        {
            JObject request;
            try
            {
                using (var reader = new JsonTextReader(new StringReader(text)) { DateParseHandling = DateParseHandling.None })
                    request = JObject.Load(reader);
            }
            catch (JsonException)
            {
                return new JObject { ["id"] = null, ["success"] = false, ["error"] = "The request is not JSON." }.ToString(Formatting.None);
            }
            var command = (string)request["command"];
            Reply reply;
            try
            {
                reply = state.Handle(command, request["args"] as JObject, session);
            }
            catch (Exception e)
            {
                reply = InstrumentState.Error(e.Message);
            }
            return new JObject
            {
                ["id"] = request["id"], ["command"] = command, ["success"] = reply.Success,
                ["error"] = reply.Error, ["data"] = reply.Data,
            }.ToString(Formatting.None);
        }

        private async Task Send(WebSocket socket, string text)
        {
            if (!sockets.TryGetValue(socket, out var sendLock)) return;
            await sendLock.WaitAsync().ConfigureAwait(false);
            try
            {
                if (socket.State == WebSocketState.Open)
                    await socket.SendAsync(new ArraySegment<byte>(Encoding.UTF8.GetBytes(text)), WebSocketMessageType.Text, true, CancellationToken.None).ConfigureAwait(false);
            }
            catch (Exception)
            {
                // The receive loop notices the dead socket.
            }
            finally
            {
                sendLock.Release();
            }
        }

        private void Broadcast(string name, JToken data)
        {
            var text = new JObject { ["event"] = name, ["data"] = data }.ToString(Formatting.None);
            foreach (var socket in sockets.Keys)
                Task.Run(() => Send(socket, text));
        }

        private async Task DiscoveryLoop()
        {
            while (!stopping.IsCancellationRequested)
            {
                UdpReceiveResult received;
                try
                {
                    received = await discovery.ReceiveAsync().ConfigureAwait(false);
                }
                catch (Exception)
                {
                    return;
                }
                if (Encoding.UTF8.GetString(received.Buffer).Trim() != "APEXZ_DISCOVER") continue;
                var answer = Encoding.UTF8.GetBytes(state.Info().ToString(Formatting.None));
                try
                {
                    await discovery.SendAsync(answer, answer.Length, received.RemoteEndPoint).ConfigureAwait(false);
                }
                catch (Exception)
                {
                    // The asker has gone.
                }
            }
        }

        /// <summary>
        /// Samples when due, and reports the status every ten seconds.
        /// </summary>
        private async Task ClockLoop()
        {
            var lastStatus = DateTime.UtcNow;
            while (!stopping.IsCancellationRequested)
            {
                await Task.Delay(200).ConfigureAwait(false);
                state.Tick();
                if ((DateTime.UtcNow - lastStatus).TotalSeconds >= 10)
                {
                    lastStatus = DateTime.UtcNow;
                    Broadcast("newStatus", state.Status());
                }
            }
        }

        public void Dispose()
        {
            stopping.Cancel();
            try { listener.Stop(); } catch (Exception) { }
            discovery?.Close();
            foreach (var socket in sockets.Keys)
            {
                try { socket.Abort(); } catch (Exception) { }
            }
        }
    }
}
