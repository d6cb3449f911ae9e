/*
 * Runs SocketDriver end to end against a local InstrumentServer over a WebSocket connection on the
 * loopback address. Each test builds an Instrument fixture. The fixture picks a free port, seeds
 * and starts the server over an InstrumentState, then loads the connection and binds the driver to
 * it. After that the test talks to the instrument only through the driver: initialization, setting
 * writes, start and stop with the sample event, setting the clock, and paged historic reads.
 * Disposal shuts down the driver, then the server.
 */
using System;
using System.Collections.Generic;
using System.Linq;
using System.Net;
using System.Net.Sockets;
using System.Threading;
using ApexZInstrument;
using LORLEDOR.Communication;
using LORLEDOR.Communication.Socket;
using LORLEDOR.Core;
using LORLEDOR.DataStructures;
using LORLEDOR.Instrument.Driver.Socket_v001.Concretes;
using Xunit;

namespace LORLEDOR.Communication.Socket.Tests
{
    /// <summary>
    /// SocketDriver over WebSocketConnection and the firmware's translator, against an instrument
    /// stand-in on 127.0.0.1.
    /// </summary>
    public class SocketDriverTests
    {
        /// <summary>
        /// Owns one server and one driver for the life of a test. The server is listening before
        /// the connection is loaded and the driver is bound to it.
        /// </summary>
        private sealed class Instrument : IDisposable
        {
            /// <summary>
            /// Built before the server so that history can be seeded into it first.
            /// </summary>
            public readonly InstrumentState State;
            public readonly SocketDriver Driver = new SocketDriver();
            private readonly InstrumentServer server;
            private readonly WebSocketConnection connection = new WebSocketConnection();

            public Instrument(string firmware, int history = 0)
            {
                // Binding to port 0 lets the operating system choose a free port. The listener is
                // stopped at once so that the server can bind the same port.
                var probe = new TcpListener(IPAddress.Loopback, 0);
                probe.Start();
                var port = ((IPEndPoint)probe.LocalEndpoint).Port;
                probe.Stop();

                State = new InstrumentState(firmware, port, 60);
                // With the default of 0 the instrument starts with no history.
                if (history > 0) State.FillHistory(history);
                server = new InstrumentServer(State);
                server.Start();

                // LoadConnection reports failure as false, so a rejected settings dictionary fails
                // the test here in the constructor.
                Assert.True(connection.LoadConnection(ConnectionTypes.WEBSOCKET, new Dictionary<string, string>
                {
                    { "IP Address", "127.0.0.1" }, { "Port", port.ToString() }, { "Timeout", "5000" }, { "Name", "loopback" },
                }));
                Driver.LoadDriver(connection, 1);
            }

            public void Dispose()
            {
                // The driver is shut down before the server it talks to.
                Driver.Dispose();
                server.Dispose();
            }
        }

        /// <summary>
        /// Keeps only the Data of the setting that Read returns, so tests can compare plain values.
        /// </summary>
        private static object Read(SocketDriver driver, string name) => driver.Read(name).Data;

        /// <summary>
        /// Both firmware versions must yield the same channel count and settings.
        /// </summary>
        [Theory]
        [InlineData("1.01.010")]
        [InlineData("2.40.000")]
        public void Initialize_ReadsSettingsAndChannelsAndWritesTimings(string firmware)
        {
            using (var instrument = new Instrument(firmware))
            {
                // The three spans come back as Initial Delay 4, Hold Time 2 and Sample Time 3, so
                // each argument lands on its own setting.
                Assert.True(instrument.Driver.Initialize(TimeSpan.FromSeconds(4), TimeSpan.FromSeconds(2), TimeSpan.FromSeconds(3)));

                Assert.Equal(6, instrument.Driver.Channels.Count);
                Assert.Equal("ApexZ3", Read(instrument.Driver, "Model Name"));
                Assert.Equal(firmware, Read(instrument.Driver, "Firmware Version"));
                Assert.Equal(1, Read(instrument.Driver, "Location Number"));
                // Each timing write reached the instrument, and none undid another.
                Assert.Equal(3, Read(instrument.Driver, "Sample Time"));
                Assert.Equal(2, Read(instrument.Driver, "Hold Time"));
                Assert.Equal(4, Read(instrument.Driver, "Initial Delay"));
                Assert.Equal(0, Read(instrument.Driver, "Sample Cycle"));
            }
        }

        [Fact]
        public void SetProperties_ChangesLocationAndRefusesOneTheInstrumentLacks()
        {
            using (var instrument = new Instrument("2.20.000"))
            {
                Assert.Equal(1, Read(instrument.Driver, "Location Number"));
                // Single() also checks that one setting gives exactly one result.
                var results = instrument.Driver.Write(new ISetting[] { new SocketSetting { Name = "Location Number", Data = 3 } });
                Assert.True(results.Single().Value);
                Assert.Equal(3, Read(instrument.Driver, "Location Number"));

                // The translator's refusal surfaces as the exception it throws.
                Assert.Throws<InvalidLocationException>(() =>
                    instrument.Driver.Write(new ISetting[] { new SocketSetting { Name = "Location Number", Data = 42 } }));
                // The refused write leaves the value of 3 from the earlier write in place.
                Assert.Equal(3, Read(instrument.Driver, "Location Number"));
            }
        }

        [Fact]
        public void SetProperties_ConnectsWhenNothingWasReadFirst()
        {
            using (var instrument = new Instrument("2.20.000"))
            {
                // This Write is the first call on a fresh driver, with no Read or Initialize
                // before it, so Write has to reach the instrument by itself.
                var results = instrument.Driver.Write(new ISetting[] { new SocketSetting { Name = "Location Number", Data = 3 } });
                Assert.True(results.Single().Value);
                Assert.Equal(3, Read(instrument.Driver, "Location Number"));
            }
        }

        [Fact]
        public void Commands_StartSampleStopAndSetTheClock()
        {
            using (var instrument = new Instrument("1.01.010"))
            {
                Assert.Equal("IDLE", Read(instrument.Driver, "Running State"));
                // A sample time of 1 lets a sample arrive well inside the 10-second wait below.
                instrument.Driver.Write(new ISetting[] { new SocketSetting { Name = "Sample Time", Data = 1 } });
                var received = new List<IDeviceRecord>();
                var sampled = new ManualResetEventSlim();
                // The list is locked both here and where it is read, because the handler may run
                // on a thread other than the test's.
                instrument.Driver.OnNewSample += record => { lock (received) received.Add(record); sampled.Set(); };

                Assert.True(instrument.Driver.Start());
                Assert.Equal("SAMPLING", Read(instrument.Driver, "Running State"));
                // Wait returns false on timeout, which fails the test instead of letting it hang.
                Assert.True(sampled.Wait(TimeSpan.FromSeconds(10)));
                lock (received)
                {
                    Assert.Equal(1, received[0].Location);
                    Assert.Equal(8, received[0].Channels.Count);
                }
                Assert.True(instrument.Driver.Stop());
                Assert.Equal("IDLE", Read(instrument.Driver, "Running State"));

                // SetClock returns the time it set as a nullable value; a target 3 hours back must
                // come back within 5 seconds.
                var wanted = DateTimeOffset.Now.AddHours(-3);
                var set = instrument.Driver.SetClock(wanted);
                Assert.NotNull(set);
                Assert.InRange((set.Value - wanted).TotalSeconds, -5, 5);
                // An unknown command name yields false rather than an exception.
                Assert.False(instrument.Driver.ProcessCommand("NoSuchCommand", (string)null));
            }
        }

        [Fact]
        public void HistoricRecords_ArePagedAndFiltered()
        {
            using (var instrument = new Instrument("2.10.000", history: 25))
            {
                Assert.Equal(25, instrument.Driver.GetHistoricDataCount());
                Assert.Equal(25, (int)instrument.Driver.GetDataBufferStats()["Buffer Count"]);

                // Page numbers start at 1. With 25 records and a page size of 10, the pages hold
                // 10, 10 and 5 records, and page 4 is empty.
                var pages = Enumerable.Range(1, 3).Select(page => instrument.Driver.GetHistoricData(page, 10)).ToList();
                Assert.Equal(new[] { 10, 10, 5 }, pages.Select(p => p.Count));
                var all = pages.SelectMany(p => p).ToList();
                // The pages joined in order must already be sorted by time stamp, so paging keeps
                // chronological order across page boundaries.
                Assert.Equal(all.OrderBy(r => r.TimeStamp).Select(r => r.TimeStamp), all.Select(r => r.TimeStamp));
                Assert.Empty(instrument.Driver.GetHistoricData(4, 10));

                // History is spread over locations 1 to 3, one sample time apart.
                var locationTwo = instrument.Driver.GetHistoricData(1, 100, locations: new List<int> { 2 });
                Assert.Equal(all.Count(r => r.Location == 2), locationTwo.Count);
                Assert.All(locationTwo, r => Assert.Equal(2, r.Location));
                // all[20] is the 21st oldest of 25 records. Counting from its time gives indexes
                // 20 to 24, that is 5, so the start time is inclusive.
                var since = all[20].TimeStamp.Value.LocalDateTime;
                Assert.Equal(5, instrument.Driver.GetHistoricDataCount(startDateTime: since));
            }
        }
    }
}
