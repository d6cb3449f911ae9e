/*
 * Drives the SocketService end to end over a real websocket. Each test instance builds a cache
 * configuration in a fresh temporary folder, picks a free loopback port, starts a DataCollector
 * and a SocketService on it, and connects a ClientWebSocket before the test body runs. Requests
 * are JSON envelopes whose Data field is itself a serialized JSON string, and replies are read
 * frame by frame until a whole message arrives. Messages the server pushes on its own are skipped
 * by a filter, so each request is paired with the next other message. Dispose tears down the
 * client, then the service, then the collector, and finally removes the folder.
 */
using System;
using System.Collections.Generic;
using System.IO;
using System.Linq;
using System.Net;
using System.Net.Sockets;
using System.Net.WebSockets;
using System.Text;
using System.Threading;
using LORLEDOR.Core;
using Newtonsoft.Json;
using Newtonsoft.Json.Linq;
using Xunit;

namespace LORLEDOR.Service.Tests
{
    /// <summary>
    /// Requests sent as a websocket client of the running SocketService, answered by the
    /// DataCollector over the InstrumentController and the caches.
    /// </summary>
    public class SocketServiceTests : IDisposable
    {
        /// <summary>
        /// A fresh Guid per test instance keeps repeated or parallel runs from sharing cache files.
        /// The folder is handed to CacheTests.Configuration and deleted again in Dispose.
        /// </summary>
        private readonly string folder = Path.Combine(Path.GetTempPath(), "lorledor-socket-" + Guid.NewGuid().ToString("N"));
        private readonly DataCollector collector;
        private readonly SocketService service;
        /// <summary>
        /// Connected in the constructor. Every Request and Receive goes through this one socket, so
        /// calls within a test must run one after another.
        /// </summary>
        private readonly ClientWebSocket client = new ClientWebSocket();

        public SocketServiceTests()
        {
            var configuration = CacheTests.Configuration(folder);
            int port = FreePort();
            // The port goes into the configuration under the key the service is built from, and
            // the same number forms the client URI below.
            configuration.Add("LORLEDOR.WebSocketService.PortNumber", port.ToString());
            var logger = new Logger(LogType.Error, null);
            collector = new DataCollector(configuration, logger);
            service = new SocketService(configuration, logger, collector);
            // Wait(5000) returns false rather than throwing if the connect takes longer than five
            // seconds. A fault in the connect itself is rethrown as an AggregateException.
            client.ConnectAsync(new Uri("ws://127.0.0.1:" + port + "/"), CancellationToken.None).Wait(5000);
        }

        public void Dispose()
        {
            // The client is closed before the service it is connected to, and the collector last
            // because the service was built on it. Any exception from the folder delete is
            // swallowed, so a folder that cannot be removed does not change the test result.
            client.Dispose();
            service.Dispose();
            collector.Dispose();
            try { Directory.Delete(folder, true); } catch (Exception) { }
        }

        /// <summary>
        /// Binding to port 0 lets the operating system pick an unused loopback port. The listener
        /// is stopped at once so the service can bind that number.
        /// </summary>
        private static int FreePort()
        {
            var listener = new TcpListener(IPAddress.Loopback, 0);
            listener.Start();
            int port = ((IPEndPoint)listener.LocalEndpoint).Port;
            listener.Stop();
            return port;
        }

        private JObject Request(string type, object data)
        {
            // The payload is serialized twice: the data object becomes a JSON string, which then
            // sits as a string value in the outer envelope. Null data stays a JSON null instead of
            // the text "null".
            string text = JsonConvert.SerializeObject(new { Type = type, Data = data == null ? null : JsonConvert.SerializeObject(data) });
            client.SendAsync(new ArraySegment<byte>(Encoding.UTF8.GetBytes(text)), WebSocketMessageType.Text, true, CancellationToken.None).Wait();
            // SampleReceived and WelcomeNotification messages arrive without a request, so they
            // are passed over and the first other message is taken as the reply.
            return Receive(m => (string)m["Type"] != "SampleReceived" && (string)m["Type"] != "WelcomeNotification");
        }

        private JObject Receive(Func<JObject, bool> wanted)
        {
            // The buffer holds 1 MiB per read. A larger message still arrives whole, because
            // fragments are appended to the MemoryStream until EndOfMessage.
            var buffer = new byte[1 << 20];
            // The 20-second token covers the whole search, not each read, so a steady stream of
            // unwanted messages cannot keep the loop running past it. On expiry the pending
            // receive ends and .Result throws.
            using (var timeout = new CancellationTokenSource(TimeSpan.FromSeconds(20)))
            {
                while (true)
                {
                    var message = new MemoryStream();
                    WebSocketReceiveResult result;
                    do
                    {
                        result = client.ReceiveAsync(new ArraySegment<byte>(buffer), timeout.Token).Result;
                        message.Write(buffer, 0, result.Count);
                    }
                    while (!result.EndOfMessage);

                    // Each complete message is parsed as a JSON object. Text that is not an object
                    // throws and fails the test.
                    var json = JObject.Parse(Encoding.UTF8.GetString(message.ToArray()));
                    if (wanted(json))
                    {
                        return json;
                    }
                }
            }
        }

        [Fact]
        public void Requests_AddAConnectionAndAnInstrumentFindItAndNameTheNode()
        {
            // The welcome is the first message after connecting, so it is read with a filter that
            // accepts anything before any request is sent.
            var welcome = Receive(m => true);
            Assert.Equal("WelcomeNotification", (string)welcome["Type"]);

            var added = Request("AddConnection", new { Name = "Bench", ConnectionType = "DCON_TCP", IPAddress = "127.0.0.1", Port = "1" });
            Assert.Equal("ConnectionAdded", (string)added["Type"]);
            Assert.True((bool)added["Success"]);
            // Data in a reply is a string holding another JSON document, so it is parsed a second
            // time to reach the connection's Name and Id.
            var connection = JObject.Parse((string)added["Data"]);
            Assert.Equal("Bench", (string)connection["Name"]);

            // A dictionary is used because the key "DataCollector InstrumentPoint" contains a
            // space and cannot be an anonymous-type property.
            var instrument = Request("AddInstrument", new Dictionary<string, string> { { "Location", "3" }, { "ConnectionId", (string)connection["Id"] }, { "DataCollector InstrumentPoint", "IcpDas7017Point" } });
            Assert.Equal("InstrumentAdded", (string)instrument["Type"]);
            Assert.True((bool)instrument["Success"]);

            // A second instrument at a taken location is refused.
            var taken = Request("AddInstrument", new Dictionary<string, string> { { "Location", "3" }, { "ConnectionId", (string)connection["Id"] }, { "DataCollector InstrumentPoint", "IcpDas7017Point" } });
            Assert.False((bool)taken["Success"]);

            // This query uses a lowercase location key and the one below uses Location. The first
            // returns the single instrument at 3 and the second an empty array for 4.
            var found = Request("GetInstruments", new { location = "3" });
            Assert.Equal("InstrumentDiscovery", (string)found["Type"]);
            var instruments = JArray.Parse((string)found["Data"]);
            // Location comes back as the number 3, though it was sent as the string "3".
            Assert.Equal(3, (int)instruments.Single()["Settings"]["Location"]);
            Assert.Empty(JArray.Parse((string)Request("GetInstruments", new { Location = "4" })["Data"]));

            var renamed = Request("UpdateNodeName", new { Name = "Bench Node" });
            Assert.True((bool)renamed["Success"]);
            // GetNodeName answers with the name as a plain string in Data rather than as nested
            // JSON.
            var name = Request("GetNodeName", new { });
            Assert.Equal("GetNodeName", (string)name["Type"]);
            Assert.Equal("Bench Node", (string)name["Data"]);
        }

        [Fact]
        public void Requests_OfUnknownRefusedOrIncompleteKindsAreAnsweredWithFailure()
        {
            // For the unknown type, the InstrumentCommand and the incomplete AddConnection, the
            // reply echoes the request's own Type instead of a reply type, with Success false and
            // a Message.
            var unknown = Request("NoSuchRequest", new { });
            Assert.Equal("NoSuchRequest", (string)unknown["Type"]);
            Assert.False((bool)unknown["Success"]);
            Assert.Contains("message type unknown", (string)unknown["Message"]);

            // DeviceList is refused with a "not supported" message, which differs from the
            // unknown-type text above.
            var refused = Request("DeviceList", new { });
            Assert.False((bool)refused["Success"]);
            Assert.Contains("not supported", (string)refused["Message"]);

            // A command for a location where no instrument is registered reaches nothing.
            var command = Request("InstrumentCommand", new { Location = "9", Command = "Start" });
            Assert.Equal("InstrumentCommand", (string)command["Type"]);
            Assert.False((bool)command["Success"]);

            // AddConnection requires a ConnectionType.
            var incomplete = Request("AddConnection", new { Name = "Bench" });
            Assert.Equal("AddConnection", (string)incomplete["Type"]);
            Assert.False((bool)incomplete["Success"]);
            Assert.Contains("check that the parameters were correct", (string)incomplete["Message"]);
        }
    }
}
