// Stands in for SuperWebSocket's WebSocketServer and WebSocketSession, written from the callers in
// 015: a websocket server on a TcpListener that answers the opening handshake and hands the stream
// to the managed websocket of System.Net.WebSockets.WebSocketProtocol (one session per client, text
// and binary messages, idle sessions closed, messages longer than MaxRequestLength refused). Mono's
// HttpListener does not accept websockets (AcceptWebSocketAsync is not implemented there).
using System;
using System.Collections.Concurrent;
using System.Collections.Generic;
using System.IO;
using System.Linq;
using System.Net;
using System.Net.Sockets;
using System.Net.WebSockets;
using System.Security.Cryptography;
using System.Text;
using System.Threading;
using System.Threading.Tasks;
using SuperSocket.SocketBase;
using SuperSocket.SocketBase.Config;

namespace SuperWebSocket
{
    public class WebSocketServer : IDisposable
    {
        private readonly ConcurrentDictionary<string, WebSocketSession> sessions = new ConcurrentDictionary<string, WebSocketSession>();
        private TcpListener listener;
        private Timer idleTimer;

        public event SessionHandler<WebSocketSession> NewSessionConnected;
        public event SessionHandler<WebSocketSession, string> NewMessageReceived;
        public event SessionHandler<WebSocketSession, byte[]> NewDataReceived;
        public event SessionHandler<WebSocketSession, CloseReason> SessionClosed;

        public ServerConfig Config { get; private set; }

        /// <summary>
        /// rootConfig is ignored in this stub, whereas SuperSocket keeps it and reads its settings;
        /// here setup succeeds only for a non-null config in Tcp mode.
        /// </summary>
        public bool Setup(RootConfig rootConfig, ServerConfig config)
        {
            Config = config;
            return config != null && config.Mode == SocketMode.Tcp;
        }

        /// <summary>
        /// Listens on Config.Ip ("Any" for every address) and Config.Port.
        /// </summary>
        public bool Start()
        {
            IPAddress address = string.IsNullOrEmpty(Config.Ip) || Config.Ip.Equals("Any", StringComparison.OrdinalIgnoreCase) ? IPAddress.Any : IPAddress.Parse(Config.Ip);
            listener = new TcpListener(address, Config.Port);
            listener.Start();
            Task.Factory.StartNew(AcceptLoop, TaskCreationOptions.LongRunning);

            if (Config.ClearIdleSession)
            {
                int interval = Math.Max(1, Config.ClearIdleSessionInterval) * 1000;
                idleTimer = new Timer(_ => ClearIdleSessions(), null, interval, interval);
            }
            // This stub returns true whenever the listener starts, and a failed bind throws from
            // TcpListener.Start; SuperSocket's Start catches a listener failure and returns false
            // instead.
            return true;
        }

        public WebSocketSession GetSessionByID(string sessionID)
        {
            WebSocketSession session;
            return sessionID != null && sessions.TryGetValue(sessionID, out session) ? session : null;
        }

        public IEnumerable<WebSocketSession> GetAllSessions()
        {
            return sessions.Values.ToArray();
        }

        public void Dispose()
        {
            if (idleTimer != null)
            {
                idleTimer.Dispose();
                idleTimer = null;
            }

            TcpListener stopping = listener;
            listener = null;
            if (stopping != null)
            {
                try { stopping.Stop(); } catch (Exception) { }
            }

            foreach (WebSocketSession session in sessions.Values.ToArray())
            {
                session.Close(CloseReason.ServerShutdown);
            }
        }

        private void AcceptLoop()
        {
            while (true)
            {
                TcpListener current = listener;
                if (current == null)
                {
                    return;
                }

                TcpClient client;
                try
                {
                    client = current.AcceptTcpClient();
                }
                catch (Exception)
                {
                    return;
                }

                Task.Factory.StartNew(() => Accept(client));
            }
        }

        /// <summary>
        /// Answers the opening handshake (RFC 6455 4.2); a request that is not a websocket upgrade
        /// gets 400.
        /// </summary>
        private void Accept(TcpClient client)
        {
            WebSocket socket;
            IPEndPoint remoteEndPoint;
            try
            {
                NetworkStream stream = client.GetStream();
                var headers = new Dictionary<string, string>(StringComparer.OrdinalIgnoreCase);
                string line;
                bool first = true;
                while (!string.IsNullOrEmpty(line = ReadLine(stream)))
                {
                    int colon = line.IndexOf(':');
                    if (!first && colon > 0)
                    {
                        headers[line.Substring(0, colon).Trim()] = line.Substring(colon + 1).Trim();
                    }
                    first = false;
                }

                string upgrade, key;
                if (!headers.TryGetValue("Upgrade", out upgrade) || !"websocket".Equals(upgrade, StringComparison.OrdinalIgnoreCase) || !headers.TryGetValue("Sec-WebSocket-Key", out key))
                {
                    byte[] refusal = Encoding.ASCII.GetBytes("HTTP/1.1 400 Bad Request\r\nConnection: close\r\nContent-Length: 0\r\n\r\n");
                    stream.Write(refusal, 0, refusal.Length);
                    client.Close();
                    return;
                }

                string accept;
                using (var sha1 = SHA1.Create())
                {
                    accept = Convert.ToBase64String(sha1.ComputeHash(Encoding.ASCII.GetBytes(key + "258EAFA5-E914-47DA-95CA-C5AB0DC85B11")));
                }
                byte[] response = Encoding.ASCII.GetBytes("HTTP/1.1 101 Switching Protocols\r\nUpgrade: websocket\r\nConnection: Upgrade\r\nSec-WebSocket-Accept: " + accept + "\r\n\r\n");
                stream.Write(response, 0, response.Length);

                remoteEndPoint = (IPEndPoint)client.Client.RemoteEndPoint;
                socket = WebSocketProtocol.CreateFromStream(stream, true, null, TimeSpan.FromSeconds(30));
            }
            catch (Exception)
            {
                client.Close();
                return;
            }

            var session = new WebSocketSession(this, socket, remoteEndPoint);
            sessions[session.SessionID] = session;
            NewSessionConnected?.Invoke(session);
            Receive(session);
            client.Close();
        }

        private static string ReadLine(Stream stream)
        {
            var line = new StringBuilder();
            int value;
            while ((value = stream.ReadByte()) >= 0 && value != '\n')
            {
                if (value != '\r')
                {
                    line.Append((char)value);
                }
            }
            return line.ToString();
        }

        private void Receive(WebSocketSession session)
        {
            var buffer = new byte[Math.Max(1024, Config.ReceiveBufferSize)];
            var message = new MemoryStream();
            CloseReason reason = CloseReason.ClientClosing;

            try
            {
                while (session.Socket.State == WebSocketState.Open)
                {
                    WebSocketReceiveResult result = session.Socket.ReceiveAsync(new ArraySegment<byte>(buffer), CancellationToken.None).Result;
                    session.LastActiveTime = DateTime.Now;

                    if (result.MessageType == WebSocketMessageType.Close)
                    {
                        break;
                    }

                    message.Write(buffer, 0, result.Count);
                    if (Config.MaxRequestLength > 0 && message.Length > Config.MaxRequestLength)
                    {
                        reason = CloseReason.ProtocolError;
                        break;
                    }

                    if (!result.EndOfMessage)
                    {
                        continue;
                    }

                    byte[] data = message.ToArray();
                    message.SetLength(0);

                    if (result.MessageType == WebSocketMessageType.Text)
                    {
                        NewMessageReceived?.Invoke(session, Encoding.UTF8.GetString(data));
                    }
                    else
                    {
                        NewDataReceived?.Invoke(session, data);
                    }
                }
            }
            catch (Exception)
            {
                reason = session.InClosing ? reason : CloseReason.SocketError;
            }

            session.Close(reason);
        }

        private void ClearIdleSessions()
        {
            DateTime limit = DateTime.Now.AddSeconds(-Config.IdleSessionTimeOut);
            foreach (WebSocketSession session in sessions.Values.Where(s => s.LastActiveTime < limit).ToArray())
            {
                session.Close(CloseReason.TimeOut);
            }
        }

        internal void OnSessionClosed(WebSocketSession session, CloseReason reason)
        {
            WebSocketSession removed;
            sessions.TryRemove(session.SessionID, out removed);
            SessionClosed?.Invoke(session, reason);
        }
    }

    /// <summary>
    /// One connected websocket client.
    /// </summary>
    public class WebSocketSession
    {
        private readonly WebSocketServer server;
        private readonly object sendLock = new object();
        private int closed;

        internal WebSocketSession(WebSocketServer server, WebSocket socket, IPEndPoint remoteEndPoint)
        {
            this.server = server;
            Socket = socket;
            RemoteEndPoint = remoteEndPoint;
            SessionID = Guid.NewGuid().ToString();
            LastActiveTime = DateTime.Now;
            SocketSession = new SocketSessionInfo(this);
        }

        internal WebSocket Socket { get; }

        public string SessionID { get; }

        public IPEndPoint RemoteEndPoint { get; }

        public DateTime LastActiveTime { get; internal set; }

        /// <summary>
        /// True once the session is closing or its websocket is no longer open.
        /// </summary>
        public bool InClosing
        {
            get { return closed != 0 || Socket.State != WebSocketState.Open; }
        }

        public SocketSessionInfo SocketSession { get; }

        /// <summary>
        /// Sends one text message; sends to one session go out one at a time.
        /// </summary>
        public void Send(string message)
        {
            byte[] data = Encoding.UTF8.GetBytes(message);
            lock (sendLock)
            {
                if (!Socket.SendAsync(new ArraySegment<byte>(data), WebSocketMessageType.Text, true, CancellationToken.None).Wait(Math.Max(1, server.Config.SendTimeOut)))
                {
                    throw new TimeoutException("Sending to the websocket session timed out.");
                }
            }
            LastActiveTime = DateTime.Now;
        }

        /// <summary>
        /// Closes the session once; later calls do nothing.
        /// </summary>
        public void Close(CloseReason reason)
        {
            if (Interlocked.Exchange(ref closed, 1) != 0)
            {
                return;
            }

            try
            {
                if (Socket.State == WebSocketState.Open || Socket.State == WebSocketState.CloseReceived)
                {
                    Socket.CloseOutputAsync(WebSocketCloseStatus.NormalClosure, reason.ToString(), CancellationToken.None).Wait(1000);
                }
            }
            catch (Exception)
            {
            }

            server.OnSessionClosed(this, reason);
        }
    }

    /// <summary>
    /// The transport under a session: Client is its websocket while that is open, else null.
    /// </summary>
    public class SocketSessionInfo
    {
        private readonly WebSocketSession session;

        internal SocketSessionInfo(WebSocketSession session)
        {
            this.session = session;
        }

        public WebSocket Client
        {
            get { return session.Socket.State == WebSocketState.Open ? session.Socket : null; }
        }
    }
}
