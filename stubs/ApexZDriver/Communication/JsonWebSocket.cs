// Stands in for the ApexZ driver library: the websocket transport (System.Net.WebSockets).
using System;
using System.IO;
using System.Net.WebSockets;
using System.Text;
using System.Threading;
using System.Threading.Tasks;

namespace ApexZDriver.Communication
{
    public class JsonWebSocket : IJsonSocket, IDisposable
    {
        private ClientWebSocket socket;
        private readonly SemaphoreSlim sendLock = new SemaphoreSlim(1, 1);
        private CancellationTokenSource receiveCancel;
        private int closedRaised;

        public event Action<string> OnMessage;
        public event Action OnClosed;

        public bool IsConnected => socket != null && socket.State == WebSocketState.Open;

        /// <summary>
        /// Opens the websocket and starts reading; false when the instrument does not answer within
        /// timeout milliseconds.
        /// </summary>
        public async Task<bool> Connect(Uri remoteUri, int timeout)
        {
            socket = new ClientWebSocket();
            socket.Options.KeepAliveInterval = TimeSpan.FromSeconds(20);
            closedRaised = 0;
            using (var cts = new CancellationTokenSource(timeout > 0 ? timeout : 10000))
            {
                try
                {
                    await socket.ConnectAsync(remoteUri, cts.Token).ConfigureAwait(false);
                }
                catch (Exception)
                {
                    socket.Dispose();
                    socket = null;
                    return false;
                }
            }
            receiveCancel = new CancellationTokenSource();
            var s = socket;
            var token = receiveCancel.Token;
            Task.Run(() => ReceiveLoop(s, token));
            return true;
        }

        private async Task ReceiveLoop(ClientWebSocket s, CancellationToken token)
        {
            var buffer = new byte[16384];
            try
            {
                while (s.State == WebSocketState.Open && !token.IsCancellationRequested)
                {
                    using (var message = new MemoryStream())
                    {
                        WebSocketReceiveResult result;
                        do
                        {
                            result = await s.ReceiveAsync(new ArraySegment<byte>(buffer), token).ConfigureAwait(false);
                            if (result.MessageType == WebSocketMessageType.Close)
                                return;
                            message.Write(buffer, 0, result.Count);
                        } while (!result.EndOfMessage);

                        if (result.MessageType == WebSocketMessageType.Text)
                            OnMessage?.Invoke(Encoding.UTF8.GetString(message.ToArray()));
                    }
                }
            }
            catch (Exception)
            {
                // A dropped connection ends the loop.
            }
            finally
            {
                RaiseClosed();
            }
        }

        private void RaiseClosed()
        {
            if (Interlocked.Exchange(ref closedRaised, 1) == 0)
                OnClosed?.Invoke();
        }

        public async Task<bool> Send(string json)
        {
            var s = socket;
            if (s == null || s.State != WebSocketState.Open)
                return false;
            var bytes = Encoding.UTF8.GetBytes(json);
            await sendLock.WaitAsync().ConfigureAwait(false);
            try
            {
                await s.SendAsync(new ArraySegment<byte>(bytes), WebSocketMessageType.Text, true, CancellationToken.None).ConfigureAwait(false);
                return true;
            }
            catch (Exception)
            {
                return false;
            }
            finally
            {
                sendLock.Release();
            }
        }

        public async Task Close(bool force)
        {
            var s = socket;
            if (s == null)
                return;
            try
            {
                if (!force && s.State == WebSocketState.Open)
                {
                    using (var cts = new CancellationTokenSource(2000))
                        await s.CloseOutputAsync(WebSocketCloseStatus.NormalClosure, "closing", cts.Token).ConfigureAwait(false);
                }
                else
                {
                    s.Abort();
                }
            }
            catch (Exception)
            {
                s.Abort();
            }
            finally
            {
                receiveCancel?.Cancel();
                RaiseClosed();
            }
        }

        public void Dispose()
        {
            Close(true).Wait();
            socket?.Dispose();
            socket = null;
        }
    }
}
