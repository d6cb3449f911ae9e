// Stands in for the ApexZ driver library: requests and replies matched by id over one JSON socket,
// and the events the instrument pushes.
using System;
using System.Collections.Concurrent;
using System.IO;
using System.Threading;
using System.Threading.Tasks;
using ApexZDriver.Communication;
using ApexZDriver.Communication.Concretes;
using Newtonsoft.Json;
using Newtonsoft.Json.Linq;

namespace ApexZDriver.Instrument
{
    public class JsonChannel
    {
        public static readonly JsonSerializerSettings SerializerSettings = new JsonSerializerSettings
        {
            DateParseHandling = DateParseHandling.None,
            DateTimeZoneHandling = DateTimeZoneHandling.Local
        };
        public static readonly JsonSerializer Serializer = JsonSerializer.Create(SerializerSettings);

        private readonly ConcurrentDictionary<int, TaskCompletionSource<JObject>> pending = new ConcurrentDictionary<int, TaskCompletionSource<JObject>>();
        private int lastId;
        private IJsonSocket socket;

        /// <summary>
        /// Raised with the name and data of each event the instrument pushes.
        /// </summary>
        public event Action<string, JToken> OnEvent;

        /// <summary>
        /// Raised when the socket closes.
        /// </summary>
        public event Action OnClosed;

        public int DefaultTimeout { get; set; }

        public JsonChannel(IJsonSocket socket, int defaultTimeout)
        {
            DefaultTimeout = defaultTimeout > 0 ? defaultTimeout : 10000;
            Attach(socket);
        }

        public IJsonSocket Socket => socket;

        /// <summary>
        /// Moves the channel onto another socket (after a reconnect); requests still waiting fail.
        /// </summary>
        public void Attach(IJsonSocket newSocket)
        {
            if (socket != null)
            {
                socket.OnMessage -= HandleMessage;
                socket.OnClosed -= HandleClosed;
            }
            socket = newSocket;
            socket.OnMessage += HandleMessage;
            socket.OnClosed += HandleClosed;
        }

        private void HandleClosed()
        {
            foreach (var id in pending.Keys)
            {
                if (pending.TryRemove(id, out var waiting))
                    waiting.TrySetResult(null);
            }
            OnClosed?.Invoke();
        }

        private void HandleMessage(string text)
        {
            JObject message;
            try
            {
                using (var reader = new JsonTextReader(new StringReader(text)) { DateParseHandling = DateParseHandling.None })
                    message = JObject.Load(reader);
            }
            catch (JsonException)
            {
                return;
            }

            var eventName = (string)message["event"];
            if (eventName != null)
            {
                OnEvent?.Invoke(eventName, message["data"]);
                return;
            }

            var id = message["id"];
            if (id != null && id.Type == JTokenType.Integer && pending.TryRemove((int)id, out var request))
                request.TrySetResult(message);
        }

        /// <summary>
        /// Sends a command and waits for its reply. With enableJsonExceptions a refused, failed or
        /// unanswered request throws; without, it gives the default value (null), except for
        /// results that cannot be null, which always throw.
        /// </summary>
        public async Task<T> Request<T>(string command, object args, int? timeout, bool enableJsonExceptions)
        {
            var id = Interlocked.Increment(ref lastId);
            var reply = new TaskCompletionSource<JObject>(TaskCreationOptions.RunContinuationsAsynchronously);
            pending[id] = reply;

            var message = new JObject
            {
                ["id"] = id,
                ["command"] = command,
                ["args"] = args == null ? JValue.CreateNull() : JToken.FromObject(args, Serializer)
            };

            if (!await socket.Send(message.ToString(Formatting.None)).ConfigureAwait(false))
            {
                pending.TryRemove(id, out _);
                return Fail<T>(new ApexZJsonException($"The instrument connection is closed ({command})."), enableJsonExceptions);
            }

            var wait = timeout.HasValue && timeout.Value > 0 ? timeout.Value : DefaultTimeout;
            // The wait's timer is cancelled once answered, so no timer outlives the request.
            var waiting = new CancellationTokenSource();
            var finished = await Task.WhenAny(reply.Task, Task.Delay(wait, waiting.Token)).ConfigureAwait(false);
            waiting.Cancel();
            pending.TryRemove(id, out _);
            if (finished != reply.Task || reply.Task.Result == null)
                return Fail<T>(new TimeoutException($"The instrument did not answer {command} within {wait} ms."), enableJsonExceptions);

            var answer = reply.Task.Result;
            if (answer.Value<bool?>("success") != true)
                return Fail<T>(new ApexZJsonException((string)answer["error"] ?? $"The instrument refused {command}."), enableJsonExceptions);

            var data = answer["data"];
            if (data == null || data.Type == JTokenType.Null)
                return Fail<T>(new ApexZJsonException($"The instrument sent no data for {command}."), enableJsonExceptions);
            return data.ToObject<T>(Serializer);
        }

        private static T Fail<T>(Exception error, bool enableJsonExceptions)
        {
            if (enableJsonExceptions || default(T) != null)
                throw error;
            return default(T);
        }
    }
}
