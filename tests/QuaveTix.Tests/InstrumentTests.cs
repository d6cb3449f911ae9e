/*
 * Tests the download, audit trail and configuration view models against an InstrumentServer
 * running on loopback. Each test builds an Instrument, which finds a free port, fills an
 * InstrumentState with the given firmware and record history, and starts the server. The test then
 * connects through ApexFactory to get the driver class for that firmware and passes the driver to
 * the view model. The using block disposes the server after each test.
 */
using System;
using System.IO;
using System.Linq;
using System.Net;
using System.Net.Sockets;
using System.Text;
using ApexZDriver.Communication.Concretes;
using ApexZDriver.Instrument.JsonInterfaces;
using ApexZDriver.v200.Concretes.DataDownload;
using ApexZInstrument;
using QuaveTix.ViewModels;
using QuaveTix.ViewModels.DataDownload;
using QuaveTix.Views.ApexAuditTrailDownload;
using QuaveTix.Views.ApexUploadConfig;
using Telerik.Reporting;
using Telerik.Reporting.Processing;
using Xunit;

namespace QuaveTix.Tests
{
    /// <summary>
    /// The view models the download, audit trail, configuration and login windows use, against the
    /// instrument stand-in on a free 127.0.0.1 port.
    /// </summary>
    public class InstrumentTests
    {
        private sealed class Instrument : IDisposable
        {
            public readonly AutoDiscoverResponse Address;
            private readonly InstrumentServer server;

            public Instrument(string firmware, int history = 0)
            {
                // Binding to port 0 makes the OS choose a free port; that port is read and then
                // released for the server to use.
                var probe = new TcpListener(IPAddress.Loopback, 0);
                probe.Start();
                var port = ((IPEndPoint)probe.LocalEndpoint).Port;
                probe.Stop();

                var state = new InstrumentState(firmware, port, 60);
                // Download tests pass a record count here; the other tests start with no history.
                if (history > 0) state.FillHistory(history);
                server = new InstrumentServer(state);
                server.Start();
                Address = new AutoDiscoverResponse { DeviceIp = "127.0.0.1", Port = port.ToString() };
            }

            /// <summary>
            /// Because of the `as` cast, a connected driver of a different class comes back as
            /// null.
            /// </summary>
            public T Connect<T>() where T : class => ApexFactory.Connect(Address, false, 5000).Result as T;

            public void Dispose() => server.Dispose();
        }

        [Fact]
        public void Download_SelectedLocationsPageByPageToTheSaveCallback()
        {
            using (var instrument = new Instrument("2.40.000", 450))
            {
                var vm = new ApexBufferedDataViewModel200(instrument.Connect<ApexZDriver.v240.ApexZInstrument>(), instrument.Address);
                BulkDataRecords saved = null;
                // The callback only records what it is given and reports success, so the test can
                // inspect what SaveToDatabase sends.
                vm.OnSaveData = records => { saved = records; return System.Threading.Tasks.Task.FromResult(true); };

                Assert.True(vm.LoadLocationStats().Result);
                Assert.Equal(450, vm.LocationDataStats.Sum(s => s.count));
                // Location 2 is left out; 450 − 300 shows it held 150 of the records.
                var chosen = vm.LocationDataStats.Where(s => s.location.locationNumber != 2).ToList();
                vm.SelectedLocationDataStats = chosen;

                Assert.True(vm.LoadData(null, null, false).Result);
                Assert.Equal(300, vm.DataRecords.Count);
                Assert.DoesNotContain(vm.DataRecords, r => r.location.locationNumber == 2);
                // Progress reaches 100 once every selected location has been read.
                Assert.Equal(100, vm.DataDownloadProgress);
                Assert.True(vm.SaveToDatabase().Result);
                // The saved package carries the instrument's firmware string and only the chosen
                // 300 records.
                Assert.Equal(("2.40.000", 300), (saved.Firmware, saved.DataRecords.Count));
                Assert.NotEmpty(saved.Calibration.ChannelParam.ChannelLabels);
                vm.Close();
            }
        }

        [Fact]
        public void Download_FirstGenerationRecordsArriveInTheStoredForm()
        {
            using (var instrument = new Instrument("1.01.010", 5))
            {
                var vm = new ApexBufferedDataViewModel(instrument.Connect<ApexZDriver.v101.ApexZInstrument>(), instrument.Address);
                // Before LoadData nothing is loaded, so saving reports false.
                Assert.False(vm.SaveToDatabase().Result);
                Assert.True(vm.LoadData().Result);
                Assert.Equal(5, vm.DataRecords.Count);
                Assert.All(vm.DataRecords, r => Assert.NotNull(r.location.name));
                // Each record has one channel value for each calibration channel label.
                Assert.Equal(vm.BulkPackage.Calibration.ChannelParam.ChannelLabels.Count, vm.DataRecords[0].channelData.Count);
            }
        }

        [Fact]
        public void AuditTrail_LoadsAndRendersThePdfReport()
        {
            using (var instrument = new Instrument("1.01.010"))
            {
                var vm = new ApexAuditTrailDataViewModel(instrument.Connect<ApexZDriver.v101.ApexZInstrument>(), instrument.Address);
                Assert.True(vm.LoadData().Result);
                Assert.Contains(vm.AuditLogs, e => e.Action == "Power on");

                // Entries are sorted newest first before being bound to the report.
                var report = new AuditTrailReport { DataSource = vm.AuditLogs.OrderByDescending(x => x.Timestamp).ToList() };
                report.ReportParameters["InstrumentSN"].Value = "SN-1";
                var pdf = new ReportProcessor().RenderReport("PDF", new InstanceReportSource { ReportDocument = report }, null).DocumentBytes;
                // A rendered PDF starts with the ASCII header "%PDF".
                Assert.StartsWith("%PDF", Encoding.ASCII.GetString(pdf, 0, 4));
                vm.Close();
            }
        }

        [Fact]
        public void ConfigViewModel_InstrumentConfigUploadsWhole()
        {
            using (var instrument = new Instrument("1.01.010"))
            {
                var apex = instrument.Connect<ApexZDriver.v101.ApexZInstrument>();
                var vm = new ApexZViewModel(apex);
                Assert.True(vm.Initialize().Result);
                Assert.Equal(5, vm.Locations.Count);
                // Extra settings are read along with the configuration; "main" is the first key.
                Assert.Equal("main", vm.ExtraSettings.Keys.First());

                var config = vm.GetConfig();
                // The configuration read from the instrument uploads back with every part
                // accepted.
                Assert.Equal(UploadConfigResult.Successful, UploadConfigResults.Classify(apex.UpdateConfig(config).Result));
                // Adding a duplicate of the first user makes the instrument refuse the Users part
                // only, so the result is PartiallyFailed.
                config.Users.Add(config.Users[0]);
                Assert.Equal(UploadConfigResult.PartiallyFailed, UploadConfigResults.Classify(apex.UpdateConfig(config).Result));
                vm.Close().Wait();
            }
        }
    }
}
