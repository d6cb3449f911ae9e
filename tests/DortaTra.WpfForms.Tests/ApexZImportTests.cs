/*
 * Feeds ApexZ sample records to ApexDataDownload.DownloadDataToDatabase and checks what the
 * database holds afterwards, through the static services that the MainDatabase fixture opened. The
 * Calibration and Sample helpers build the records. Values reads back one data set's stored values
 * in time order, and Location finds a configured location by its long name. The first test passes
 * a BulkDataRecords straight in and then repeats the same download. The second wraps a JSON
 * document in a one-entry tar made by Tar, runs it through ImportLSDxFile.Import and the importer
 * view model, and also passes a plain file through. Each test uses its own serial number, so their
 * data sets stay apart.
 */
using System;
using System.Collections.Generic;
using System.Data;
using System.IO;
using System.Linq;
using System.Text;
using ApexZDriver.Instrument.Components;
using ApexZDriver.v200.Concretes;
using ApexZDriver.v200.Concretes.DataDownload;
using DortaTra.Database.Database;
using DortaTra.Database.DataSets;
using DortaTra.Database.Instrumentation.Devices;
using DortaTra.Database.Locations;
using DortaTra.DataStructures.DataSets;
using DortaTra.DataStructures.Locations;
using DortaTra.WpfForms.ApexZ;
using Newtonsoft.Json.Linq;
using QuaveTix.ViewModels;
using Xunit;

namespace DortaTra.WpfForms.Tests
{
    /// <summary>
    /// ApexZ data downloaded or imported from an LSDx file into the temporary database, through
    /// what the download and import windows call once they hold the records.
    /// </summary>
    [Collection("Database")]
    public class ApexZImportTests
    {
        private readonly MainDatabase db;

        public ApexZImportTests(MainDatabase db) { this.db = db; }

        /// <summary>
        /// The serial becomes the instrument ID: the first test looks up instrument 4100001 after
        /// downloading records whose calibration names serial 4100001.
        /// </summary>
        static Calibration Calibration(string serial) => new Calibration
        {
            InstrumentParam = new CalibrationInstrumentParam { Model = "APEXZ3", SerialNumber = serial },
            FlowParam = new CalibrationFlowParam { FlowRate = 1.0, FlowRateUnits = "CFM" },
            DueAt = new DateTime(2025, 1, 1),
        };

        /// <summary>
        /// Each sample has two counting channels labelled 0.5 and 5.0 that hold small and large. It
        /// also has a Temp reading of 21.5, an RH reading of null, a 60 s sample time and a set
        /// flow flag. A null recipe leaves Recipe null, which is the case where the group names the
        /// location.
        /// </summary>
        static SimplifiedSample Sample(DateTime at, string location, string recipe, string group, long small, long large)
        {
            return new SimplifiedSample
            {
                timestamp = at,
                preset = new Preset { sampleParam = new SampleParam { sampleTime = 60 }, channelParam = new ChannelParam { channelMax = 2, channelEnable = new List<bool> { true, true } } },
                location = new Location { locationNumber = 1, name = location },
                recipe = recipe == null ? null : new Recipe { name = recipe },
                group = new Group { Name = group },
                channelLabels = new List<string> { "0.5", "5.0" },
                channelData = new List<long> { small, large },
                analogLabels = new List<string> { "Temp", "RH" },
                analogData = new List<double?> { 21.5, null },
                validAnalogs = new List<bool> { true, true },
                recordStatus = new RecordStatus { flow = true },
            };
        }

        /// <summary>
        /// Single throws when no location, or more than one, has that long name, so a lookup also
        /// fails the test if a download made a duplicate.
        /// </summary>
        static ConfigLocation Location(string nameLong) => LocationServices.Items.Cast<ConfigLocation>().Single(x => x.NameLong == nameLong);

        static List<double> Values(int instrument, int location, string type)
        {
            // If no data set matches, cfg is null and the query line throws, so a missing set
            // fails the test instead of reading as empty.
            ConfigDataSet cfg = DataSetServices.Items.GetByParameters(instrument, location, 0, new DataType(type));
            var values = new List<double>();
            using (IDataReader r = DatabaseServices.DB.Main.SqlSelect("SELECT val FROM data_point WHERE data_set_id = " + cfg.DataSetID + " ORDER BY date_time"))
            {
                while (r.Read()) values.Add(r.GetDouble(0));
            }
            return values;
        }

        [Fact]
        public void DownloadedSamplesGoToOneLocationPerRecipeOrGroupAndLocationName()
        {
            var t0 = new DateTime(2024, 6, 3, 10, 0, 0, DateTimeKind.Local);
            var records = new BulkDataRecords
            {
                Calibration = Calibration("4100001"), Firmware = "2.1.0",
                DataRecords = new List<SimplifiedSample>
                {
                    Sample(t0, "Tank 3", "Mix A", "Line 1", 500, 20),
                    Sample(t0.AddMinutes(1), "Tank 3", "Mix A", "Line 1", 700, 30),
                    // No recipe: the group names the location.
                    Sample(t0.AddMinutes(2), "Door", null, "Line 2", 90, 0),
                }
            };
            // Counted before the download, so the checks below do not depend on how many locations
            // the database already holds.
            int locations = LocationServices.Items.Count;

            Assert.True(ApexDataDownload.DownloadDataToDatabase(records).Result);

            Assert.Equal(locations + 2, LocationServices.Items.Count);
            ConfigLocation tank = Location("Mix A - Tank 3"), door = Location("Line 2 - Door");
            // The download writes the new location ID back into each record, replacing the 1 that
            // Sample set.
            Assert.Equal(tank.ID, records.DataRecords[0].location.locationNumber);
            Assert.Equal(door.ID, records.DataRecords[2].location.locationNumber);
            Assert.Equal("APEXZ3", InstrumentServices.Items.GetItemById(4100001).Model);

            Assert.Equal(new double[] { 500, 700 }, Values(4100001, tank.ID, "0.5"));
            // STIM holds each record's sample time (60 s) and TEMP its Temp reading, one row per
            // sample like the counts.
            Assert.Equal(new double[] { 60, 60 }, Values(4100001, tank.ID, "STIM"));
            Assert.Equal(new double[] { 21.5, 21.5 }, Values(4100001, tank.ID, "TEMP"));
            Assert.Equal(new double[] { 90 }, Values(4100001, door.ID, "0.5"));
            // The bad-flow flag of the record reaches the stored status; the virtual normalized
            // and differential sets exist, with no rows of their own.
            Assert.Equal(StatusBits.BadFlow, (StatusBits)DataSetServices.CurrentData.GetByParameters(4100001, tank.ID, 0, new DataType("0.5")).DataPoint.Status.Value & StatusBits.BadFlow);
            Assert.NotNull(DataSetServices.Items.GetByParameters(4100001, tank.ID, 0, new DataType("C0.5")));
            // Values throws on a missing set, so an empty list here means the D0.5 set exists but
            // holds no rows.
            Assert.Empty(Values(4100001, tank.ID, "D0.5"));

            // The same download again finds the locations and skips the stored samples.
            Assert.True(ApexDataDownload.DownloadDataToDatabase(records).Result);
            Assert.Equal(locations + 2, LocationServices.Items.Count);
            Assert.Equal(new double[] { 500, 700 }, Values(4100001, tank.ID, "0.5"));
        }

        /// <summary>A tar archive holding one file (ustar header, data padded to 512 bytes, two zero blocks).</summary>
        static byte[] Tar(string name, byte[] data)
        {
            // The ustar header fields go at their fixed offsets: name 0, mode 100, owner 108,
            // group 116, size 124, mtime 136, checksum 148, type 156, and magic and version 257.
            var header = new byte[512];
            void Put(int at, string text) => Encoding.ASCII.GetBytes(text).CopyTo(header, at);
            Put(0, name);
            Put(100, "0000644\0");
            Put(108, "0000000\0");
            Put(116, "0000000\0");
            // The size is written in octal as eleven digits and a NUL; for example, 1000 bytes
            // gives 00000001750.
            Put(124, Convert.ToString(data.Length, 8).PadLeft(11, '0') + "\0");
            Put(136, "00000000000\0");
            // While the header sum is taken, the checksum field counts as eight spaces, so it is
            // filled with spaces here and overwritten at the end.
            Put(148, "        ");
            header[156] = (byte)'0';
            Put(257, "ustar\0" + "00");
            // The sum of all 512 header bytes in octal: six digits, a NUL and a space. It has to
            // come after every other field is written.
            Put(148, Convert.ToString(header.Sum(b => b), 8).PadLeft(6, '0') + "\0 ");
            var tar = new MemoryStream();
            tar.Write(header, 0, 512);
            tar.Write(data, 0, data.Length);
            // Pads the data to a whole 512-byte block and adds the two zero blocks that end the
            // archive. For 1000 bytes that is 24 bytes of padding plus 1024; for 512 bytes it is
            // only the 1024, since (512 - 0) % 512 is 0.
            tar.Write(new byte[(512 - data.Length % 512) % 512 + 1024], 0, (512 - data.Length % 512) % 512 + 1024);
            return tar.ToArray();
        }

        [Fact]
        public void AnLsdxTarIsReadFromItsFirstEntryAndAPlainFileAsItIs()
        {
            var t0 = new DateTime(2024, 6, 4, 8, 0, 0, DateTimeKind.Local);
            // The document carries a header with firmware, model, serial and calibration, then the
            // samples, then an empty audit trail list.
            var document = new JObject
            {
                ["header"] = JObject.FromObject(new { firmware = "2.1.0", modelName = "APEXZ3", serialNumber = "4100002", calibration = Calibration("4100002") }),
                ["samples"] = JArray.FromObject(new[] { Sample(t0, "Bay", "Mix B", "Line 1", 40, 4) }),
                ["auditTrails"] = new JArray(),
            };
            // Both files go in the fixture folder, which the fixture's Dispose deletes.
            string tarPath = Path.Combine(db.Folder, "import.LSDx"), plainPath = Path.Combine(db.Folder, "old.LSDx");
            File.WriteAllBytes(tarPath, Tar("data.json", Encoding.UTF8.GetBytes(document.ToString())));
            File.WriteAllText(plainPath, "old plain text");

            // What the import window does with the reader: parse it, then save the records.
            bool saved = false;
            // Import hands the callback a reader over the tar's entry. Its result follows the
            // callback's return: true here and false for the plain file below.
            Assert.True(ImportLSDxFile.Import(tarPath, reader =>
            {
                var viewModel = new DataFileImporterViewModel(reader);
                Assert.True(viewModel.Init().Result);
                // The view model's records, calibration and firmware go through the same download
                // call as in the first test.
                saved = ApexDataDownload.DownloadDataToDatabase(new BulkDataRecords { DataRecords = viewModel.DataRecords, Calibration = viewModel.Calibration, Firmware = viewModel.Firmware }).Result;
                return saved;
            }));
            Assert.True(saved);
            // The location was made from the recipe and the location name, and it holds the single
            // 0.5 count of 40.
            Assert.Equal(new double[] { 40 }, Values(4100002, Location("Mix B - Bay").ID, "0.5"));

            // A file that is not a tar archive is handed over as plain text.
            string text = null;
            // The callback returns false here, and Import returns that false, yet it still hands
            // over the whole text.
            Assert.False(ImportLSDxFile.Import(plainPath, reader => { text = reader.ReadToEnd(); return false; }));
            Assert.Equal("old plain text", text);
        }
    }
}
