/*
 * Runs the Modbus drivers against a StarDevice, served either by a ModbusTcpServer on loopback or
 * by a ModbusAsciiServer on one end of a socat pty pair. It checks what the drivers set on the
 * device and store in the database. Run drives each exchange by servicing the connection and
 * running queued tasks until a condition holds or the time runs out. Points reads stored rows by
 * data type and instrument ID. The later tests skip the transport: ProbeApc and Probe7017 reach
 * protected queue, timeout and save members, and reflection calls a private status handler of
 * DriverRtApexZ. Each networked test closes the connection, server and device in a finally block.
 */
using System;
using System.Collections.Generic;
using System.Data;
using System.Diagnostics;
using System.IO;
using System.Linq;
using System.Net;
using System.Reflection;
using System.Threading;
using Bribelio.Core.Multitasking;
using Bribelio.Instrumentation;
using DortaTra.Database.Database;
using DortaTra.Database.DataSets;
using DortaTra.Database.Instrumentation.Devices;
using DortaTra.Database.Instrumentation.IO;
using DortaTra.Database.Locations;
using DortaTra.DataStructures.DataSets;
using DortaTra.DataStructures.Instrumentation.Devices;
using DortaTra.DataStructures.Instrumentation.Drivers;
using DortaTra.DataStructures.Instrumentation.IO;
using DortaTra.Instrumentation.Drivers.Lorledor.DataCollector;
using Instrumentation.Devices;
using Instrumentation.Drivers;
using Instrumentation.Drivers.Lorledor;
using Instrumentation.IO;
using StarCounter;
using Xunit;

namespace Instrumentation.Tests
{
    /// <summary>
    /// The Modbus drivers against the counter stand-in on 127.0.0.1, over the Ethernet connection
    /// the real-time services build (and Modbus ASCII over a socat pty pair, as the wizards use),
    /// serviced the way the client's timers service it.
    /// </summary>
    [Collection("Database")]
    public class StarCounterDriverTests
    {
        /// <summary>
        /// Taking the fixture makes xunit open the shared database before these tests run.
        /// </summary>
        public StarCounterDriverTests(DatabaseFixture db) { }

        private static IoConnEthernetModbus Connect(ModbusTcpServer server)
        {
            // Called after server.Start, so the port read here is the one the server listens on.
            var cfg = new ConfigConnEthernetModbus { IPAddress = IPAddress.Loopback, Port = server.Port };
            return new IoConnEthernetModbus(cfg);
        }

        /// <summary>
        /// Each round services the connection, runs all queued tasks and then tests done. It
        /// returns true on the first round where done holds, and false once the wall-clock deadline
        /// passes. Rounds are 10 ms apart.
        /// </summary>
        private static bool Run(IoConnModbus conn, Func<bool> done, int seconds)
        {
            DateTime end = DateTime.Now.AddSeconds(seconds);
            while (DateTime.Now < end)
            {
                conn.Service();
                TaskManager.ProcessAllTasks();
                if (done())
                    return true;
                Thread.Sleep(10);
            }
            return false;
        }

        /// <summary>
        /// Rows of value, time and status for every data set of that type under the instrument,
        /// oldest first, whatever their location.
        /// </summary>
        private static List<object[]> Points(string dataType, int instrumentID)
        {
            var rows = new List<object[]>();
            using (IDataReader r = DatabaseServices.DB.Main.SqlSelect(
                "SELECT dp.val, dp.date_time, dp.status FROM data_point dp JOIN data_set ds ON ds.id = dp.data_set_id WHERE ds.data_type = '" + dataType + "' AND ds.sensor_id = " + instrumentID + " ORDER BY dp.date_time"))
                while (r.Read())
                    rows.Add(new[] { r.GetValue(0), r.GetValue(1), r.GetValue(2) });
            return rows;
        }

        [Fact]
        public void ApcStartSequenceSetsTheCounterUpAndItsRecordIsStoredDecoded()
        {
            // RecordStatus 0x32 is expected back as 0x02 once 0x10 and 0x20 are cleared.
            // InvalidParticleChannels 0x0002 marks the 0.5 channel, which the checks below find
            // skipped. The clock starts an hour off, so the driver's clock setting shows up in the
            // check.
            var device = new StarDevice { SerialNumber = 2400001, SampleTime = 60, RecordStatus = 0x32, InvalidParticleChannels = 0x0002, ClockOffset = TimeSpan.FromHours(-1) };
            // The second argument matches the number of records the device holds: the later tests
            // pass 7 and 3 and find that many.
            device.Begin(false, 0);
            var server = new ModbusTcpServer(device, 0);
            server.Start();
            IoConnEthernetModbus conn = Connect(server);
            try
            {
                var driver = (DriverRtLorledorApc)DriverFactory.MakeDriver(DriverTypeID.RtLorledorApc);
                ConfigDriver cfg = DriverFactory.MakeConfig(DriverTypeID.RtLorledorApc);
                // The driver and the contact below share ID 901.
                cfg.DriverID = 901;
                // Two seconds, which replaces the device's 60 (checked below), so samples arrive
                // well within Run's limit.
                cfg.Parameters.set_Param("sample_time", "2");
                driver.DriverConfig = cfg;
                driver.InstrumentContactConfig = new ConfigInstrumentContact { ContactID = 901, DriverID = 901, ConnectionType = ConnectionType.ModbusEthernet,
                    InstrumentAddress = 1, LocationID = 1, DataBufferDownloadEnabled = false };
                conn.Drivers.Push(driver);
                Assert.True(driver.Start());

                // The first status poll follows the start after 15 s.
                Assert.True(Run(conn, () => Points("0.3", 2400001).Count > 0, 40), "no sample stored");

                // Start sequence: remote mode, settings, clock, location name and number, started.
                Assert.True(device.Remote && device.Running);
                Assert.Equal(2, device.SampleTime);
                Assert.Equal(1, device.LocationNumber);
                Assert.Equal(LocationServices.Items[1].NameShort, device.LocationName(1));
                // Within 5 s of the test machine's clock, despite the hour offset the device
                // started with.
                Assert.True((device.Clock - DateTime.Now).Duration() < TimeSpan.FromSeconds(5));
                Assert.Equal(DriverState.Running, driver.DriverState);

                // Flow rate 100 (hundredths of cfm) and view volume 10000 (hundredths) are scaled.
                ConfigInstrument instrument = InstrumentServices.Items.GetItemById(2400001);
                Assert.Equal(1.0f, instrument.FlowRate);
                Assert.Equal(100.0f, instrument.ViewVolume);

                // The stored values are the record's: counts high word first, floats low word
                // first, status 0x10/0x20 masked off, a channel without its valid bit skipped.
                object[] point = Points("0.3", 2400001)[0];
                DateTime stamp = Convert.ToDateTime(point[1]);
                // Registers 0 and 1 hold the record's time as seconds since 1970, high word first;
                // matching them picks the device record behind the stored point.
                ushort[] rec = device.Records.Single(r => ((r[0] << 16) | r[1]) == (int)(stamp - new DateTime(1970, 1, 1)).TotalSeconds);
                // The count for channel 0.3 sits in registers 8 and 9, high word first.
                Assert.Equal((rec[8] << 16) | rec[9], Convert.ToInt32(point[0]));
                Assert.Equal(0x02, Convert.ToInt32(point[2]));
                // The temperature float has its high word in register 41 and its low word in
                // register 40; the joined int is read back as float bits.
                float temp = BitConverter.ToSingle(BitConverter.GetBytes((rec[41] << 16) | rec[40]), 0);
                // Compared to four decimal places.
                Assert.Equal(temp, Convert.ToDouble(Points("TEMP", 2400001).Single(p => Convert.ToDateTime(p[1]) == stamp)[0]), 4);
                // The 0.5 channel, marked invalid, has no row at that time, while channel 1.0
                // does.
                Assert.DoesNotContain(Points("0.5", 2400001), p => Convert.ToDateTime(p[1]) == stamp);
                Assert.Contains(Points("1.0", 2400001), p => Convert.ToDateTime(p[1]) == stamp);
            }
            finally
            {
                // Closed in this order whether or not an assertion failed, so no server stays up
                // for the next test.
                conn.Dispose();
                server.Stop();
                device.End();
            }
        }

        // Starts an active count sampler for the device over Modbus TCP and reports whether it stored what stored() looks for.
        private static bool SamplerStores(StarDevice device, int id, Func<bool> stored)
        {
            device.Begin(false, 0);
            var server = new ModbusTcpServer(device, 0);
            server.Start();
            IoConnEthernetModbus conn = Connect(server);
            try
            {
                // MakeDriver returns the base type, so the contact is set through a cast below.
                var driver = DriverFactory.MakeDriver(DriverTypeID.RtLorledorActiveCountSampler);
                ConfigDriver cfg = DriverFactory.MakeConfig(DriverTypeID.RtLorledorActiveCountSampler);
                cfg.DriverID = id;
                cfg.Parameters.set_Param("sample_time", "2");
                driver.DriverConfig = cfg;
                ((DriverRtLorledorActiveCountSampler)driver).InstrumentContactConfig = new ConfigInstrumentContact { ContactID = id, DriverID = id,
                    ConnectionType = ConnectionType.ModbusEthernet, InstrumentAddress = 1, LocationID = 2, DataBufferDownloadEnabled = false };
                conn.Drivers.Push(driver);
                Assert.True(driver.Start());
                // Returning from inside try still runs the finally, so the device is ended before
                // the caller reads more points from the database.
                return Run(conn, stored, 40);
            }
            finally
            {
                conn.Dispose();
                server.Stop();
                device.End();
            }
        }

        [Fact]
        public void RacTakesItsAnalogChannelTypesFromTheDataTypesReply()
        {
            var device = new StarDevice { ProductName = "VIABLE", ModelName = "Remote R50", SerialNumber = 2400003 };

            // The analog channels the types block names (TEMP, RH) are stored with the sample time.
            Assert.True(SamplerStores(device, 904, () => Points("RH", 2400003).Count > 0), "no analog sample stored");
            // The wait was on RH alone; the TEMP and STIM rows must exist by then too.
            Assert.NotEmpty(Points("TEMP", 2400003));
            Assert.NotEmpty(Points("STIM", 2400003));
        }

        [Fact]
        public void ActiveCountSamplerSetsUpAnLpcUnitAndStoresItsSamples()
        {
            // The same sampler path with an LPC product name; a STIM row shows that a sample was
            // stored.
            var device = new StarDevice { ProductName = "LPC", ModelName = "LPC 5104", SerialNumber = 2400005 };
            Assert.True(SamplerStores(device, 905, () => Points("STIM", 2400005).Count > 0), "no sample stored");
        }

        [Fact]
        public void DetectScansAddressesUntilTheCounterAnswers()
        {
            // The device sits at address 3, so the scan has to pass the lower addresses first.
            // LocationNamesHalved goes with the name length of 4 checked below.
            var device = new StarDevice { Address = 3, SerialNumber = 2400002, ModelName = "Remote 5104", LocationNamesHalved = true };
            // Seven records, reported back as RecordCount.
            device.Begin(false, 7);
            var server = new ModbusTcpServer(device, 0);
            server.Start();
            IoConnEthernetModbus conn = Connect(server);
            try
            {
                var detect = (DriverDetectLorledorStar)DriverFactory.MakeDriver(DriverTypeID.DetectLorledorStar);
                detect.DriverConfig = DriverFactory.MakeConfig(DriverTypeID.DetectLorledorStar);
                EventArgsDetectInstrument found = null;
                // Events without an instrument config are ignored, and only the first event with
                // one is kept.
                detect.DetectedInstrument += (s, e) => { if (e.InstrumentConfig != null && found == null) found = e; };
                conn.Drivers.Push(detect);
                Assert.True(detect.Start());

                // A longer limit than the other tests, since the scan goes address by address.
                Assert.True(Run(conn, () => found != null, 90), "counter not found");
                Assert.Equal(3, found.InstrumentAddress);
                Assert.Equal(2400002, found.InstrumentConfig.InstrumentID);
                Assert.Equal("Remote 5104", found.InstrumentConfig.Model);
                Assert.Equal(7, found.RecordCount);
                Assert.Equal(200, found.LocationNameCount);
                Assert.Equal(4, found.MaxLocationNameLength);
            }
            finally
            {
                conn.Dispose();
                server.Stop();
                device.End();
            }
        }

        [Fact]
        public void DownloadOverSerialModbusAsciiStoresRecordsUnderTheLocationTheCounterNamesAndClearsThem()
        {
            string folder = Path.Combine(Path.GetTempPath(), "star-serial-" + Guid.NewGuid().ToString("N"));
            Directory.CreateDirectory(folder);
            // socat links two raw ptys, named COM7 and device, inside the folder; the driver opens
            // one end and the server opens the other.
            Process socat = Process.Start(new ProcessStartInfo("socat", "pty,raw,echo=0,link=" + folder + "/COM7 pty,raw,echo=0,link=" + folder + "/device") { UseShellExecute = false });
            string cwd = Environment.CurrentDirectory;
            var device = new StarDevice { SerialNumber = 2400004 };
            // Three records to download.
            device.Begin(false, 3);
            // The counter's location 1 is named LOC002 (as a location upload leaves it).
            device.WriteHolding(40200, 0x4C4F);
            device.WriteHolding(40201, 0x4330);
            device.WriteHolding(40202, 0x3032);
            ModbusAsciiServer server = null;
            IoConnSerialModbus conn = null;
            try
            {
                // Waits up to 5 s (50 × 100 ms) for socat to create the link.
                for (int i = 0; i < 50 && !File.Exists(folder + "/device"); i++)
                    Thread.Sleep(100);
                // Requests that arrive in ASCII are answered by a TCP server's Process, so both
                // transports share one reply path.
                server = new ModbusAsciiServer(device, folder + "/device", new ModbusTcpServer(device, 0).Process);
                server.Start();

                // The wizards list ports by name and keep the number; under Mono "COM7" is ./COM7.
                Environment.CurrentDirectory = folder;
                // Single fails unless exactly one COM name is listed; the number taken from that
                // name opens the port.
                int port = ComPortServices.GetPortNumberFrom(ComPortServices.FetchAvailablePortNames().Single(n => n.StartsWith("COM")));
                conn = new IoConnSerialModbus(new ConfigConnSerialModbus { ComPort = port });
                var download = new DriverDownloadLorledorStar { DriverConfig = DriverFactory.MakeConfig(DriverTypeID.DownloadLorledorStar) };
                bool finished = false;
                download.Finished += (s, e) => finished = true;
                conn.Drivers.Push(download);
                Assert.True(download.Start());

                Assert.True(Run(conn, () => finished, 60), "download not finished");
                // One row per downloaded record: all three.
                Assert.Equal(3, Points("0.3", 2400004).Count);
                // Exactly one location is expected, ID 2, the one the counter's location name
                // resolved to.
                using (IDataReader r = DatabaseServices.DB.Main.SqlSelect("SELECT DISTINCT location_id FROM data_set WHERE sensor_id = 2400004"))
                {
                    Assert.True(r.Read());
                    Assert.Equal(2, Convert.ToInt32(r.GetValue(0)));
                    Assert.False(r.Read());
                }
                // The download leaves the device with no records.
                Assert.Equal(0, device.RecordCount);
            }
            finally
            {
                // The working directory is restored first, since it is shared by everything in the
                // process.
                Environment.CurrentDirectory = cwd;
                if (conn != null)
                    conn.Dispose();
                if (server != null)
                    server.Stop();
                device.End();
                // socat is stopped before its folder is deleted.
                socat.Kill();
                Directory.Delete(folder, true);
            }
        }

        /// <summary>
        /// Opens up the protected queue and timeout path, so the retry rules can be driven without
        /// a device.
        /// </summary>
        private class ProbeApc : DriverRtLorledorApc
        {
            public DriverMsgQueue Queue { get { return m_qMessages; } }
            /// <summary>
            /// The tag assertions show 2 as the retry count and 500 as the starting timeout in
            /// milliseconds; 31 and 0 are passed through as they are.
            /// </summary>
            public void Enqueue(DriverMsg msg, TimeoutHandler handler) { QueueMessage(msg, 31, 0, 2, 500, null, handler); }
            /// <summary>
            /// Calls OnTimeout directly with a timeout message for this driver, as if the timer had
            /// fired.
            /// </summary>
            public void TimeOut() { OnTimeout(new DriverMsgTimeout(DriverID, null, null)); }
        }

        [Fact]
        public void ATimedOutCommandIsRetriedWithItsTimeoutDoubledThenGivenUp()
        {
            var driver = new ProbeApc { InstrumentContactConfig = new ConfigInstrumentContact { ContactID = 902, LocationID = 1 } };
            int handled = 0;
            driver.Enqueue(new LorledorStarMsg().Status(), (s, e) => handled++);
            // The tag on the queued message carries the retry and timing state that the steps
            // below change.
            var tag = (DriverMsgTagRt)driver.Queue.Top.Tag;

            // A sent command waits at least 4 s, however small its own timeout.
            tag.CommandWasSent = true;
            // 3 s since sending is under the 4 s floor, so no retry is used.
            tag.SendTime = tag.SendTime.AddMilliseconds(-3000);
            driver.Service();
            Assert.Equal(2, tag.Retries);
            // 4.1 s since sending is past the floor, so a retry is used. The timeout doubles from
            // 500 to 1000, and the command is marked for resending.
            tag.SendTime = tag.SendTime.AddMilliseconds(-1100);
            driver.Service();
            Assert.Equal(1, tag.Retries);
            Assert.Equal(1000, tag.TimeoutInMilliseconds);
            Assert.False(tag.CommandWasSent);

            // A timeout uses the last retry and doubles the timeout again, to 2000; the handler is
            // not called yet.
            driver.TimeOut();
            Assert.Equal(0, tag.Retries);
            Assert.Equal(2000, tag.TimeoutInMilliseconds);
            Assert.Equal(0, handled);

            // With no retries left, the handler runs once and the message leaves the queue.
            driver.TimeOut();
            Assert.Equal(1, handled);
            Assert.Equal(0, driver.Queue.Count);
        }

        /// <summary>
        /// Builds a GetDeviceStatus message to queue.
        /// </summary>
        private class LorledorStarMsg
        {
            public DriverMsg Status()
            {
                return new Protocols.Lorledor.LorledorStarModbusMsgBuilder().BuildMessage(Protocols.Lorledor.LorledorStarModbusMsgCommandID.GetDeviceStatus);
            }
        }

        /// <summary>
        /// Reaches the protected SaveData with inputs 1 and 2 set up to scale 4–20 mA to 0–100
        /// percent, as RH and TEMP at location 1. The private sensor array is filled by reflection.
        /// Each Save call in the tests uses a new driver.
        /// </summary>
        private class Probe7017 : DriverRtIcpDas7017
        {
            public DataSetWriter Save(IDictionary<int, string> readings, DateTime stamp, LORLEDOR.DataStructures.DeviceStatus deviceStatus = null)
            {
                m_cfgContact = new ConfigInstrumentContact { ContactID = 903, LocationID = 1 };
                m_statusContact.ContactID = 903;
                m_statusContact.InstrumentID = 7017001;
                var sensors = (AnalogSensorInfo[])typeof(DriverRtIcpDas7017).GetField("m_arrSensorInfos", BindingFlags.NonPublic | BindingFlags.Instance).GetValue(this);
                DataType[] types = { DataTypes.RelativeHumidity, DataTypes.Temperature };
                for (int i = 0; i < 2; i++)
                {
                    sensors[i] = new AnalogSensorInfo(null, "-Custom-", 4, 20, UnitTypes.Milliamps, 0, 100, UnitTypes.Percent, types[i]);
                    m_inputAnalogChannels[i] = new InstrumentDataInputSettings { Enabled = true, InstrumentChannel = (short)(i + 1), LocationID = 1, DataType = types[i], Units = UnitTypes.Percent };
                }
                var writer = new DataSetWriter { DataCollectionType = DataCollectionTypes.Continuous, InstrumentContactID = 903, InstrumentID = 7017001, LocationID = 1 };
                bool stop = false;
                // SaveData has to report success, even in the call where one reading is refused.
                Assert.True(SaveData(readings, deviceStatus ?? new LORLEDOR.DataStructures.DeviceStatus(), ref writer, ref stop, ref stamp, null));
                return writer;
            }
        }

        [Fact]
        public void AnalogReadingsScaleFrom4To20MilliampsAndThe7017RefusesOutsideItsWindow()
        {
            var sensor = new AnalogSensorInfo(null, "-Custom-", 4, 20, UnitTypes.Milliamps, 0, 100, UnitTypes.Percent, DataTypes.RelativeHumidity);
            // (12 - 4) / (20 - 4) × 100 = 50.
            Assert.Equal(50.0, sensor.AnalogToData(12.0), 6);
            // Below 4 mA and above 20 mA, the result clamps to 0 and 100.
            Assert.Equal(0.0, sensor.AnalogToData(2.0), 6);
            Assert.Equal(100.0, sensor.AnalogToData(21.0), 6);

            // Adds instrument 7017001, the ID Probe7017 saves under.
            InstrumentServices.Items.Add(new ConfigInstrument(7017001, "I-7017", "ICP DAS 7017", ConfigInstrument.NeverDownloadedDate, 0f, UnitTypes.CubicFeetPerMinute));
            var stamp = new DateTime(2021, 3, 4, 5, 6, 0);
            // 2 mA is still inside the module's window (and clamps to the minimum); 1.5 mA is a
            // sensor failure.
            DataSetWriter writer = new Probe7017().Save(new Dictionary<int, string> { { 1, "2.0" }, { 2, "1.5" } }, stamp);
            // Input 1 at 2.0 mA clamps to 0.
            Assert.Equal(0.0, Convert.ToDouble(Points("RH", 7017001).Single(p => Convert.ToDateTime(p[1]) == stamp)[0]), 6);
            Assert.DoesNotContain(Points("TEMP", 7017001), p => Convert.ToDateTime(p[1]) == stamp);
            // The refused 1.5 mA reading leaves exactly one error message.
            Assert.Single(writer.DataSetsLastWrittenTo.GetDataCollectionErrorMessages());
            writer = new Probe7017().Save(new Dictionary<int, string> { { 1, "16.0" } }, stamp.AddMinutes(1));
            // (16 - 4) / 16 × 100 = 75.
            Assert.Equal(75.0, Convert.ToDouble(Points("RH", 7017001).Single(p => Convert.ToDateTime(p[1]) == stamp.AddMinutes(1))[0]), 6);
        }

        [Fact]
        public void The7017StoresASampleWhoseLimitAlarmIsOnAnAlgorithmLine()
        {
            InstrumentServices.Items.Add(new ConfigInstrument(7017001, "I-7017", "ICP DAS 7017", ConfigInstrument.NeverDownloadedDate, 0f, UnitTypes.CubicFeetPerMinute));
            var stamp = new DateTime(2021, 3, 4, 6, 6, 0);
            // Alarm 033 belongs to Algo01, not to one of the eight analog lines.
            var status = new LORLEDOR.DataStructures.DeviceStatus { StatusList = new List<KeyValuePair<string, bool>> { new KeyValuePair<string, bool>("Low Device Limit Exceeded 033", true) } };
            new Probe7017().Save(new Dictionary<int, string> { { 1, "12.0" } }, stamp, status);
            // The sample is stored despite the alarm: 12 mA gives 50.
            Assert.Equal(50.0, Convert.ToDouble(Points("RH", 7017001).Single(p => Convert.ToDateTime(p[1]) == stamp)[0]), 6);
        }

        [Fact]
        public void ApexZReportsBadFlowOnlyWhenAFlowStatusIsSet()
        {
            // Each case runs on a fresh driver: the flow status clear, then set, with the laser
            // clear both times.
            foreach (bool flow in new[] { false, true })
            {
                var driver = new DriverRtApexZ { InstrumentContactConfig = new ConfigInstrumentContact { ContactID = 906, LocationID = 1 } };
                var status = new LORLEDOR.DataStructures.DeviceStatus { Communicating = true, Running = true,
                    StatusList = { new KeyValuePair<string, bool>("flow", flow), new KeyValuePair<string, bool>("laser", false) } };
                // ProcessRealTimeStatus is private, so it is invoked by reflection.
                typeof(DriverRtApexZ).GetMethod("ProcessRealTimeStatus", BindingFlags.NonPublic | BindingFlags.Instance).Invoke(driver, new object[] { status });
                // The error flag and the bad-flow message both follow the flow status.
                Assert.Equal(flow, driver.InstrumentContactStatus.DataCollectionErrorOccurred);
                Assert.Equal(flow, driver.InstrumentContactStatus.ErrorMessages.Contains(DortaTra.Core.Strings.DataStatusBadFlow));
            }
        }
    }
}
