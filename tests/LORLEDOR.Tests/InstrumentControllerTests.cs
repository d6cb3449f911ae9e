/*
 * Runs an InstrumentController against a scripted TCP module on loopback. The fixture starts a
 * listener on a free port and a background thread that accepts one client and answers
 * carriage-return-terminated commands. The test adds a connection to that port and an instrument
 * at location 5 with scaling on channel 002, starts it, waits for two SampleReceived records, and
 * checks their location, channel count and values. The responder's poll counter makes each set of
 * readings one higher than the last, which is how the first sample is told from the second.
 */
using System;
using System.Collections.Generic;
using System.Globalization;
using System.Linq;
using System.Net;
using System.Net.Sockets;
using System.Text;
using System.Threading;
using LORLEDOR.Communication;
using LORLEDOR.Core;
using LORLEDOR.DataStructures;
using LORLEDOR.Instrument.Class;
using LORLEDOR.Instruments;
using Xunit;

namespace LORLEDOR.Tests
{
    public class InstrumentControllerTests : IDisposable
    {
        /// <summary>
        /// Port 0 asks the system for a free port; the test later reads the chosen one from
        /// LocalEndpoint.
        /// </summary>
        private readonly TcpListener listener = new TcpListener(IPAddress.Loopback, 0);
        /// <summary>
        /// Used only by the responder thread, it counts the reading requests answered so far.
        /// </summary>
        private int polls;

        public InstrumentControllerTests()
        {
            listener.Start();
            // The thread is a background thread, so a responder still blocked on accept or read
            // does not keep the test process alive.
            new Thread(Respond) { IsBackground = true }.Start();
        }

        /// <summary>
        /// A 7017 at address 03: name, configuration (+/-20 mA, engineering) and readings that
        /// grow by one milliamp per poll.
        /// </summary>
        private void Respond()
        {
            // Any exception, including the one raised when Dispose stops the listener while it
            // waits in AcceptTcpClient, ends the thread silently.
            try
            {
                using (TcpClient client = listener.AcceptTcpClient())
                using (NetworkStream stream = client.GetStream())
                {
                    var line = new StringBuilder();
                    int b;
                    // Bytes are collected until '\r', which ends one command. The loop ends when
                    // the client closes and ReadByte returns -1.
                    while ((b = stream.ReadByte()) >= 0)
                    {
                        if (b != '\r') { line.Append((char)b); continue; }
                        string request = line.ToString();
                        line.Clear();
                        // Name, configuration and read requests for address 03 get fixed or
                        // counted replies, any other command for that address gets "?03", and
                        // unrelated text gets no reply at all. Readings are "+" followed by i +
                        // polls in 00.000 form, so on the first poll channel 1 is "+01.000" and
                        // channel 8 is "+08.000".
                        string reply = request == "$03M" ? "!037017"
                            : request == "$032" ? "!030D0600"
                            : request == "#03" ? ">" + string.Concat(Enumerable.Range(1, 8).Select(i => "+" + (i + polls).ToString("00.000", CultureInfo.InvariantCulture)))
                            : request.StartsWith("$03") || request.StartsWith("#03") ? "?03" : null;
                        // The counter is raised after the reply string is built, so the first poll
                        // uses polls = 0.
                        if (request == "#03") polls++;
                        if (reply != null)
                        {
                            // Replies are ASCII and end with the same '\r' terminator as requests.
                            byte[] bytes = Encoding.ASCII.GetBytes(reply + "\r");
                            stream.Write(bytes, 0, bytes.Length);
                        }
                    }
                }
            }
            catch (Exception)
            {
            }
        }

        public void Dispose()
        {
            listener.Stop();
        }

        private class NullLogger : ILogger
        {
            public string FilePath => null;
            public LogType LoggingLevel => LogType.Error;
            public void Log(string message, LogType level) { }
        }

        [Fact]
        public void DeliversSamplesReadFromA7017()
        {
            var controller = new InstrumentController(new ConfigurationProvider(), new NullLogger(), null, null);
            var samples = new List<IDeviceRecord>();
            var received = new ManualResetEventSlim();
            // The handler may run on another thread, so the list is locked, and the event is set
            // when the second record arrives.
            controller.SampleReceived += record => { lock (samples) { samples.Add(record); if (samples.Count == 2) received.Set(); } };

            IConnectionPoint connection = controller.AddConnection("dcon", ConnectionTypes.IcpDasDcon, new[]
            {
                new KeyValuePair<string, string>("IPAddress", "127.0.0.1"),
                new KeyValuePair<string, string>("Port", ((IPEndPoint)listener.LocalEndpoint).Port.ToString()),
            });
            // Slave Address 3 matches the responder's 03 prefix. Channel 002's scalar 2 and offset
            // 0.5 turn its raw 2.000 into 2 × 2 + 0.5 = 4.5.
            IInstrumentPoint point = controller.AddInstrument("5", connection, new[]
            {
                new KeyValuePair<string, string>("DataCollector InstrumentPoint", "IcpDas7017Point"),
                new KeyValuePair<string, string>("Slave Address", "3"),
                new KeyValuePair<string, string>("Sample Time", "1"),
                new KeyValuePair<string, string>("Analog Channel 002 Scalar", "2"),
                new KeyValuePair<string, string>("Analog Channel 002 Offset", "0.5"),
            });

            Assert.Equal("7017", point.Structure.Settings.ModelName);
            Assert.Same(point, controller.FindInstruments(5).Single());
            // A second instrument may not take the location.
            Assert.Throws<InvalidLocationException>(() => controller.AddInstrument("5", connection, new KeyValuePair<string, string>[0]));

            Assert.True(controller.StartInstrument(point.Id));
            Assert.True(received.Wait(10000));
            // Disposing before the asserts stops polling, so samples no longer grows while it is
            // read.
            controller.Dispose();

            IDeviceRecord first = samples[0];
            Assert.Equal(5, first.Location);
            Assert.Equal(8, first.Channels.Count);
            // Channels[1] is channel 002, scaled to 4.5 on the first poll. Channels[0] and
            // Channels[7] are the unscaled 1 and 8, and the second sample's first channel is 2,
            // one higher than in the first.
            Assert.Equal(1.0, double.Parse(first.Channels[0].Value), 3);
            Assert.Equal(2 * 2.0 + 0.5, double.Parse(first.Channels[1].Value), 3);
            Assert.Equal(8.0, double.Parse(first.Channels[7].Value), 3);
            Assert.Equal(2.0, double.Parse(samples[1].Channels[0].Value), 3);
            Assert.True(point.Structure.Status.Communicating);
        }
    }
}
