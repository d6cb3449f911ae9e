/*
 * Exposes the data collector to WebSocket clients through a SuperWebSocket server that the
 * constructor configures and starts. Text messages from clients are deserialized into
 * ServiceMessage objects and stamped with the sender's session id. They are checked against
 * MessageType and passed to the collector's ProcessRequest, with their Data turned into key/value
 * pairs. The collector answers through MessageReceived, which PublishMessage routes back to the
 * session named in From or broadcasts when From is empty. SampleReceived samples go to every
 * session. Send and Emit JSON-encode non-string Data before writing, and binary frames are
 * answered with an error.
 */
using System;
using System.IO;
using System.Text;
using System.Linq;
using System.Threading.Tasks;
using System.Xml.Linq;
using System.Collections.Generic;
using Newtonsoft.Json;
using Newtonsoft.Json.Linq;
using SuperSocket.SocketBase;
using SuperSocket.SocketBase.Config;
using SuperWebSocket;
using LORLEDOR.Instrument.Class;
using LORLEDOR.Core;
using LORLEDOR.DataStructures;

namespace LORLEDOR.Service
{
    public class SocketService : IDisposable
    {
        protected WebSocketServer server;
        protected int port;
        protected string name;
        /// <summary>
        /// Default request size limit, replaced only by a parsable MaxRequestLength setting.
        /// </summary>
        protected int maxRequestLength = 1024;
        protected IConfigurationProvider configurationProvider;
        protected IDataCollector dataCollector;
        protected ILogger logger;
        protected readonly object callLock = new object();

        public SocketService(IConfigurationProvider configurationProvider, ILogger logger, IDataCollector dataCollector, int port = 8181, string name = "Data Collecter WebSocket Server")
        {
            this.configurationProvider = configurationProvider;
            this.logger = logger;
            this.dataCollector = dataCollector;
            // Collector replies and samples reach clients only through these two handlers, each of
            // which hands the work to a task.
            this.dataCollector.MessageReceived += PublishMessage;
            this.dataCollector.SampleReceived += PublishData;
            this.port = port;

            // The port argument is only a default: a parsable PortNumber setting read here
            // replaces it, so 8181 becomes 9000 for a value of "9000".
            GetConfigurableProperties(configurationProvider);

            this.name = name;
            server = new WebSocketServer();
            // The server listens on all interfaces. Idle-session clearing drops clients that stay
            // silent too long, and MaxRequestLength caps the size of an incoming client message.
            server.Setup
            (
                new RootConfig(),
                new ServerConfig
                {
                    Name = this.name,
                    Ip = "Any",
                    Port = this.port,
                    Mode = SuperSocket.SocketBase.SocketMode.Tcp,
                    ClearIdleSession = true,
                    ClearIdleSessionInterval = 35,
                    IdleSessionTimeOut = 35,
                    SendTimeOut = 5000,
                    MaxRequestLength = maxRequestLength,
                    SendingQueueSize = 11500,
                    SendBufferSize = 10000,
                    ReceiveBufferSize = 10000,
                }
            );

            server.NewDataReceived += SocketDataReceived;
            server.NewMessageReceived += SocketMessageReceived;
            server.NewSessionConnected += SocketSessionConnected;
            server.SessionClosed += SocketSessionClosed;
            server.Start();
        }

        private void GetConfigurableProperties(IConfigurationProvider configurationProvider)
        {
            // Only keys with the "LORLEDOR.WebSocketService." prefix are considered. PortNumber and
            // MaxRequestLength are recognised and any other suffix is ignored.
            List<KeyValuePair<string, string>> properties = configurationProvider.Where(kv => kv.Key.StartsWith("LORLEDOR.WebSocketService.")).ToList();

            foreach (KeyValuePair<string, string> kv in properties)
            {
                // The suffix is used as an XML element name, so a suffix that is not a valid XML
                // name makes XElement throw out of the constructor, for example one with a space,
                // or an empty one when the key equals the prefix.
                XElement element = new XElement(kv.Key.Replace("LORLEDOR.WebSocketService.", string.Empty), kv.Value);
                switch (element.Name.LocalName)
                {
                    case "PortNumber":
                        // An unparsable port leaves the earlier value, the constructor argument or
                        // an earlier setting, in place.
                        if (!Int32.TryParse(element.Value, out int port))
                        {
                            continue;
                        }

                        this.port = port;
                        break;
                    case "MaxRequestLength":
                        // Reads kv.Value, which is the same text as element.Value; a parse failure
                        // keeps the previous limit.
                        if (Int32.TryParse(kv.Value, out int maxRequestLength))
                        {
                            this.maxRequestLength = maxRequestLength;
                        }

                        break;
                    default:
                        continue;
                }
            }
        }

        /// <summary>
        /// Runs after the session has already closed. The extra Close with ClientClosing is wrapped
        /// so that any failure is only logged.
        /// </summary>
        protected void SocketSessionClosed(WebSocketSession session, CloseReason value)
        {
            logger.Log($"SocketServer: The session with Id: {session.SessionID} has closed because \"{value.ToString()}\".", LogType.WARN);
            try
            {
                session.Close(CloseReason.ClientClosing);
            }
            catch (Exception ex)
            {
                logger.Log($"SocketServer: Error trying to close the session.\r\n{ex.ToString()}", LogType.ERROR);
            }
        }

        /// <summary>
        /// The broadcast runs on a separate task so the collector's event does not wait on socket
        /// sends. The outer catch only covers failure to start the task; errors inside it are
        /// logged by the inner catch.
        /// </summary>
        public void PublishData(IDeviceRecord record)
        {
            try
            {
                Task.Factory.StartNew(() =>
                {
                    try
                    {
                        ServiceMessage message = new ServiceMessage
                        {
                            Data = record,
                            Success = true,
                            Type = MessageType.SampleReceived.ToString(),
                        };
                        Emit(message);
                    }
                    catch (Exception ex)
                    {
                        logger.Log($"SocketServer Error: publishing Data: \r\n{ex}", LogType.ERROR);
                    }
                });
            }
            catch (Exception ex)
            {
                logger.Log($"SocketServer Error: Publish Data Error.\r\n{ex}", LogType.ERROR);
            }
        }

        public void PublishMessage(IServiceMessage message)
        {
            try
            {
                Task.Factory.StartNew(() =>
                {
                    try
                    {
                        // An empty From means the message is tied to no client, so it goes to
                        // every session through Emit.
                        if (string.IsNullOrEmpty(message.From))
                        {
                            Emit(message);
                            return;
                        }

                        // From holds a session id because SocketMessageReceived overwrote it
                        // before ProcessRequest. If that client has disconnected, the lookup gives
                        // null and the reply is dropped without logging.
                        WebSocketSession session = server.GetSessionByID(message.From);
                        if (session == null)
                        {
                            return;
                        }

                        Send(session, message);
                    }
                    catch (Exception ex)
                    {
                        logger.Log($"SocketServer Error: publishing {message.Type} message: \r\n{ex}", LogType.ERROR);
                    }
                });
            }
            catch (Exception ex)
            {
                logger.Log($"SocketServer Error: publishing {message.Type} message: \r\n{ex}", LogType.ERROR);
            }
        }

        protected void SocketSessionConnected(WebSocketSession session)
        {
            Console.WriteLine($"SocketServer: {DateTimeOffset.Now.ToString()} New Session Connected, SessionId: {session.SessionID}");
            // From carries the new session's id, which is the id that later replies to this client
            // are routed by.
            ServiceMessage message = new ServiceMessage
            {
                Type = MessageType.WelcomeNotification.ToString(),
                Data = $"SocketServer: Connected to \"{name}\" Successfully.",
                Success = true,
                From = session.SessionID
            };
            Send(session, message);
        }

        protected void SocketMessageReceived(WebSocketSession session, string value)
        {
            // Processing runs on a task so the receive callback returns at once.
            Task.Factory.StartNew(() =>
            {
                ServiceMessage message;
                MessageType messageType;

                try
                {
                    // Malformed JSON throws here and is answered by the outer catch with Type
                    // "Error" and the raw text in Data. The JSON literal null gives a null
                    // message, which fails in the inner block and again in its catch, so it also
                    // ends in the outer catch.
                    message = JsonConvert.DeserializeObject<ServiceMessage>(value);

                    try
                    {
                        // The client's own From is kept in To. From becomes the session id so
                        // PublishMessage can route the collector's reply back to this session.
                        message.To = message.From;
                        message.From = session.SessionID;
                        logger.Log($"SocketServer: \"{message.Type}\" message Received from SessionId: {session.SessionID}, IPAddress: {session.RemoteEndPoint.Address}.", LogType.INFO);

                        // Enum.TryParse is case-sensitive here and also accepts numeric text: "3"
                        // parses even without a matching named value, but "samplereceived" does
                        // not.
                        if (!Enum.TryParse(message.Type, out messageType))
                        {
                            message.Success = false;
                            message.Message = $"Warning: Could not process the \"{message.Type}\" request, message type unknown.";
                            logger.Log(message.Message, LogType.WARN);
                            Send(session, message);
                            return;
                        }

                        // Built before the switch, so Data that is not a JSON-object string throws
                        // into the inner catch and is reported to the client.
                        List<KeyValuePair<string, string>> dynamicProperyList = GetDynamicPropertyList(message.Data); 

                        switch (messageType)
                        {
                            // These list requests are refused before reaching the collector. Every
                            // other parsed type is forwarded with Data replaced by the key/value
                            // list.
                            case MessageType.Unknown:
                            case MessageType.DeviceList:
                            case MessageType.InstrumentList:
                            case MessageType.ProtocolList:
                                message.Success = false;
                                message.Message = $"Warning: Could not process the \"{message.Type}\" request, message type not supported.";
                                logger.Log(message.Message, LogType.WARN);
                                Send(session, message);
                                return;
                            default:
                                message.Data = dynamicProperyList;
                                break;
                        }

                        dataCollector.ProcessRequest(message);
                    }
                    catch (Exception ex)
                    {
                        // The error reply goes back on the same session. Data stays as far as
                        // processing got, so it may already be the key/value list, which Send then
                        // encodes.
                        message.From = session.SessionID;
                        message.Message = $"Warning: Could not process the \"{message.Type}\" message, check that the parameters are correct.\r\n{ex}";
                        message.Success = false;
                        logger.Log(message.Message, LogType.WARN);
                        Send(session, message);
                    }
                }
                catch (Exception ex)
                {
                    message = new ServiceMessage
                    {
                        From = session.SessionID,
                        Message = $"Warning: Could not process the \"{"Error"}\" message, check that the parameters are correct.\r\n{ex}",
                        Type = "Error",
                        Success = false,
                        Data = value,
                    };
                    logger.Log(message.Message, LogType.WARN);
                    Send(session, message);
                }
            });
        }

        /// <summary>
        /// Binary frames are not processed. The bytes are serialized into Data, which Newtonsoft
        /// writes as a base64 string, and returned to the sender as an error.
        /// </summary>
        protected void SocketDataReceived(WebSocketSession session, byte[] value)
        {
            ServiceMessage message = new ServiceMessage
            {
                From = session.SessionID,
                Success = false,
                Type = "Error",
                Data = JsonConvert.SerializeObject(value),
            };
            message.Message = "Error: DataMessage not supported.";
            logger.Log(message.Message, LogType.WARN);
            Send(session, message);
        }

        protected void Send(WebSocketSession session, IServiceMessage message)
        {
            // Non-string Data is serialized to a JSON string, so clients receive Data
            // double-encoded inside the message JSON; a null Data is sent as null.
            if (message.Data != null && !message.Data.GetType().Equals(typeof(string)))
            {
                // Data is replaced on the passed message itself, so sending the same object again
                // does not encode it a second time.
                message.Data = JsonConvert.SerializeObject(message.Data);
            }

            session.Send(JsonConvert.SerializeObject(message));
        }

        protected void Emit(IServiceMessage message)
        {
            // Sessions are captured once, so a client connecting during the broadcast does not
            // receive this message.
            WebSocketSession[] sessions = server.GetAllSessions().ToArray();

            // Data is encoded once, before the loop, the same way Send does it.
            if (message.Data != null && !message.Data.GetType().Equals(typeof(string)))
            {
                StringWriter sw = new StringWriter(new StringBuilder());
                using (var jsonWriter = new JsonTextWriter(sw))
                {
                    var serializer = new JsonSerializer();
                    serializer.Serialize(jsonWriter, message.Data);
                    message.Data = sw.ToString();
                }
            }

            // Each send sets From to that recipient's session id and then serializes the message.
            // A failure on one session is logged and does not stop the others.
            Parallel.ForEach(sessions, session =>
            {
                try
                {
                    // Sessions already closing or without a client socket are closed with
                    // SocketError instead of being sent to.
                    if (!session.InClosing && session.SocketSession.Client != null)
                    {
                        StringWriter sw = new StringWriter(new StringBuilder());
                        message.From = session.SessionID;
                        using (var jsonWriter = new JsonTextWriter(sw))
                        {
                            var serializer = new JsonSerializer();
                            serializer.Serialize(jsonWriter, message);
                            session.Send(sw.ToString());
                        }
                    }
                    else
                    {
                        session.Close(CloseReason.SocketError);
                    }
                }
                catch (Exception ex)
                {
                    logger.Log($"SocketServer Warning: Could not send message to session with ID: {session.SessionID}\r\n{ex}", LogType.WARN);
                }
            });

            // Logged only when there was at least one recipient, so samples that arrive with no
            // clients connected leave no log entry.
            if (sessions.Length > 0)
            {
                logger.Log($"SocketServer: Publishing Message of Type: {message.Type}\r\n\t{message.Message}", LogType.INFO);
            }
        }

        public void Dispose()
        {
            try
            {
                // server is set to null only when Dispose does not throw; a failure is just logged
                // as a warning.
                server.Dispose();
                server = null;
            }
            catch (Exception ex)
            {
                logger.Log($"SocketServer Warning: Disposing the SocketServer failed.\r\n{ex}", LogType.WARN);
            }
        }

        /// <summary>
        /// Returns the text of the named property of a JSON container. It returns null when the
        /// data is not a JContainer, the property is absent or its text is empty. For a JArray, the
        /// string key makes the indexer throw.
        /// </summary>
        protected string DynamicPropertyString(string name, object dataObject)
        {
            if (!(dataObject is JContainer container))
            {
                return null;
            }

            JToken token = container[name];
            if (token == null)
            {
                return null;
            }

            string value = token.ToString();
            if (string.IsNullOrEmpty(value))
            {
                return null;
            }

            return value;
        }

        /// <summary>
        /// Turns a JSON-object string into name/text pairs. For example {"Id":5,"On":true,"X":null}
        /// gives ("Id","5"), ("On","True"), ("X",null), since integers are read as Int64 and
        /// booleans as bool. Null data, non-string data and the JSON text null all give an empty
        /// list.
        /// </summary>
        protected List<KeyValuePair<string, string>> GetDynamicPropertyList(object data)
        {
            List<KeyValuePair<string, string>> dynamicPropertyList = new List<KeyValuePair<string, string>>();

            if (data == null) 
            {
                return dynamicPropertyList;
            }

            // Data that arrived as a nested JSON object rather than as a JSON-encoded string is
            // not a string here, so its properties are not forwarded.
            string jsonString = data as string;

            if (jsonString == null) 
            {
                return dynamicPropertyList;
            }

            // Nested objects or arrays become their JSON text through ToString. A JSON array or
            // malformed text at the top level throws to the caller.
            Dictionary<string, object> arrayValues = JsonConvert.DeserializeObject<Dictionary<string, object>>(jsonString);

            if (arrayValues == null) 
            {
                return dynamicPropertyList;
            }

            dynamicPropertyList = arrayValues.Select(kv => new KeyValuePair<string, string>(kv.Key, kv.Value == null ? null : kv.Value.ToString()))
                                             .ToList();

            return dynamicPropertyList;
        }

    }
}
