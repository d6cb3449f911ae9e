/*
 * Builds binary LSD files byte by byte, writes them into the fixture folder and runs
 * LorledorInstrumentLsdImporter over them. It checks the error that each load and each record
 * returns, and the data_point rows that reach the database. Header and Record lay out the fields
 * in host byte order, using Ascii for fixed-width text and Checksum for the closing byte, which
 * gives a 94-byte header and 70-byte records. The last test checks that DriverFactory makes the
 * expected driver class for each driver ID, plus a config of the same type carrying the default
 * parameters.
 */
using System;
using System.Collections.Generic;
using System.Data;
using System.IO;
using System.Text;
using DortaTra.Database.Database;
using DortaTra.Database.Locations;
using DortaTra.DataStructures.Instrumentation.Drivers;
using DortaTra.Instrumentation.Drivers.Lorledor.DataCollector;
using Instrumentation.Drivers;
using Instrumentation.Drivers.Lorledor;
using Instrumentation.Importers;
using Instrumentation.Importers.Lorledor;
using Xunit;

namespace Instrumentation.Tests
{
    [Collection("Database")]
    public class ImportAndFactoryTests
    {
        private readonly DatabaseFixture m_db;

        public ImportAndFactoryTests(DatabaseFixture db) { m_db = db; }

        /// <summary>
        /// Pads with spaces and then cuts to length, so each text field is exactly length bytes:
        /// "Solair 3100" gains five spaces to fill 16.
        /// </summary>
        private static void Ascii(List<byte> bytes, string text, int length)
        {
            bytes.AddRange(Encoding.ASCII.GetBytes(text.PadRight(length).Substring(0, length)));
        }

        /// <summary>
        /// Byte addition wraps modulo 256. Only the bytes from start onward are summed, so a
        /// record's checksum covers that record alone.
        /// </summary>
        private static void Checksum(List<byte> bytes, int start)
        {
            byte sum = 0;
            for (int i = start; i < bytes.Count; i++)
                sum += bytes[i];
            bytes.Add(sum);
        }

        /// <summary>
        /// Byte count: version 1, model 16, serial 4, flow rate 4, units 4, eight channel types 32,
        /// four analog types 16, four analog units 16, checksum 1, for 94 in total.
        /// </summary>
        private static List<byte> Header(byte version)
        {
            var b = new List<byte> { version };
            Ascii(b, "Solair 3100", 16);
            // The serial 2400003 is the sensor_id under which the first test's query finds the
            // stored sets.
            b.AddRange(BitConverter.GetBytes(2400003));
            b.AddRange(BitConverter.GetBytes(1.0f));
            Ascii(b, "CFM", 4);
            // Only the first two channels (0.3 and 0.5) and the first analog (TEMP, in C) are
            // named; the rest stay blank.
            foreach (string type in new[] { "0.3", "0.5", "", "", "", "", "", "" })
                Ascii(b, type, 4);
            foreach (string type in new[] { "TEMP", "", "", "" })
                Ascii(b, type, 4);
            foreach (string unit in new[] { "C", "", "", "" })
                Ascii(b, unit, 4);
            Checksum(b, 0);
            return b;
        }

        /// <summary>
        /// Byte count: timestamp 4, the byte 0x30, a short 0, location name 8, the int 60, two
        /// single bytes, eight counts 32, four floats 16, checksum 1, for 70 in total.
        /// </summary>
        private static void Record(List<byte> b, DateTime stamp, string location, bool goodChecksum)
        {
            int start = b.Count;
            // Seconds since 1970, taken from the DateTime as given, with no time zone offset
            // applied.
            b.AddRange(BitConverter.GetBytes((int)(stamp - new DateTime(1970, 1, 1)).TotalSeconds));
            b.Add(0x30);
            b.AddRange(BitConverter.GetBytes((short)0));
            Ascii(b, location, 8);
            b.AddRange(BitConverter.GetBytes(60));
            b.Add(0x03);
            b.Add(0x01);
            // In every record, channel 0.3 counts 500 and channel 0.5 counts 200.
            foreach (int count in new[] { 500, 200, 0, 0, 0, 0, 0, 0 })
                b.AddRange(BitConverter.GetBytes(count));
            foreach (float value in new[] { 21.5f, 0f, 0f, 0f })
                b.AddRange(BitConverter.GetBytes(value));
            Checksum(b, start);
            // Raising the last byte breaks the sum while the record stays 70 bytes long.
            if (!goodChecksum)
                b[b.Count - 1]++;
        }

        private string Write(List<byte> bytes, string name)
        {
            string path = Path.Combine(m_db.Folder, name);
            File.WriteAllBytes(path, bytes.ToArray());
            return path;
        }

        [Fact]
        public void LsdImporterChecksHeaderAndRecordsAndCountsATrailingPartRecord()
        {
            // The short name of an existing location, so these records resolve to it.
            string location = LocationServices.Items[1].NameShort;
            var t = new DateTime(2020, 1, 2, 10, 0, 0);
            List<byte> file = Header(10);
            Assert.Equal(94, file.Count);
            Record(file, t, location, true);
            Assert.Equal(94 + 70, file.Count);
            Record(file, t.AddMinutes(1), location, false);
            Record(file, t.AddMinutes(2), location, true);
            // Ten stray bytes after three whole records: 94 + 3 × 70 + 10 = 314 bytes.
            file.AddRange(new byte[10]);

            using (var importer = new LorledorInstrumentLsdImporter())
            {
                importer.UnknownLocationDetectedHandler = (s, e) => { };
                Assert.Equal(LoadImportFileError.None, importer.Load(Write(file, "good.lsd")).Error);
                // The format byte 10 reads back as version 1.0.
                Assert.Equal("1.0", importer.VersionString);
                // The ten trailing bytes are counted as a fourth record.
                Assert.Equal(4, importer.RecordCount);
                Assert.Equal(ImportFileRecordError.None, importer.ImportNextRecord().Error);
                // The second record fails its checksum and is not stored.
                Assert.Equal(ImportFileRecordError.CorruptedRecord, importer.ImportNextRecord().Error);
                Assert.Equal(ImportFileRecordError.None, importer.ImportNextRecord().Error);
                // The partial record reads as corrupted rather than ending the file.
                Assert.Equal(ImportFileRecordError.CorruptedRecord, importer.ImportNextRecord().Error);
                // Writes the buffered rows, so the query below sees them.
                importer.InsertCurrentBuffer();
                // The third record's time: it is the last good record.
                Assert.Equal(t.AddMinutes(2), importer.LastImportedTimestamp);
            }
            // Two 0.3 rows are expected, from the first and third records, each 500 and with no
            // status bit set.
            using (IDataReader r = DatabaseServices.DB.Main.SqlSelect(
                "SELECT COUNT(*), MIN(dp.val), MAX(dp.status) FROM data_point dp JOIN data_set ds ON ds.id = dp.data_set_id WHERE ds.data_type = '0.3' AND ds.sensor_id = 2400003"))
            {
                Assert.True(r.Read());
                Assert.Equal(2, Convert.ToInt32(r.GetValue(0)));
                Assert.Equal(500.0, Convert.ToDouble(r.GetValue(1)));
                Assert.Equal(0, Convert.ToInt32(r.GetValue(2)));
            }

            using (var importer = new LorledorInstrumentLsdImporter())
            {
                // The format byte 11 is refused before any checksum test.
                Assert.Equal(LoadImportFileError.FormatVersionNotSupported, importer.Load(Write(Header(11), "v11.lsd")).Error);
                List<byte> bad = Header(10);
                // Byte 5 lies in the model name; changing it breaks the header sum, so the header
                // is refused.
                bad[5]++;
                Assert.Equal(LoadImportFileError.WrongFormat, importer.Load(Write(bad, "bad.lsd")).Error);
                // Fifty bytes is shorter than the 94-byte header.
                Assert.Equal(LoadImportFileError.WrongFormat, importer.Load(Write(bad.GetRange(0, 50), "short.lsd")).Error);
            }
        }

        [Fact]
        public void LsdImporterAsksOnceForAnUnknownLocationTheUserSkips()
        {
            var t = new DateTime(2020, 2, 3, 10, 0, 0);
            List<byte> file = Header(10);
            Record(file, t, "NOWHERE", true);
            Record(file, t.AddMinutes(1), "NOWHERE", true);
            int asked = 0;
            using (var importer = new LorledorInstrumentLsdImporter())
            {
                // Only counts the calls; the handler changes nothing, so the location stays
                // unknown.
                importer.UnknownLocationDetectedHandler = (s, e) => asked++;
                Assert.Equal(LoadImportFileError.None, importer.Load(Write(file, "skip.lsd")).Error);
                // Both records name the same unknown location, and both are refused.
                Assert.Equal(ImportFileRecordError.UnknownLocation, importer.ImportNextRecord().Error);
                Assert.Equal(ImportFileRecordError.UnknownLocation, importer.ImportNextRecord().Error);
            }
            // The handler is asked once for both records with that name.
            Assert.Equal(1, asked);
        }

        [Fact]
        public void FactoryMakesEachDriverWithTheParametersItReads()
        {
            // Both APC IDs map to the same driver class.
            var classes = new Dictionary<DriverTypeID, Type>
            {
                { DriverTypeID.RtLorledorApc, typeof(DriverRtLorledorApc) },
                { DriverTypeID.RtLorledorApcCEMS, typeof(DriverRtLorledorApc) },
                { DriverTypeID.RtLorledorManifoldController, typeof(DriverRtLorledorManifoldController) },
                { DriverTypeID.RtLorledorMiniManifoldController, typeof(DriverRtLorledorMiniManifoldController) },
                { DriverTypeID.RtLorledorAmcManifoldController, typeof(DriverRtLorledorAmcManifoldController) },
                { DriverTypeID.RtLorledorMiniMultiplexer, typeof(DriverRtLorledorMiniMultiplexer) },
                { DriverTypeID.RtLorledorActiveCountSampler, typeof(DriverRtLorledorActiveCountSampler) },
                { DriverTypeID.RtLorledorToc, typeof(DriverRtLorledorToc) },
                { DriverTypeID.DetectLorledorStar, typeof(DriverDetectLorledorStar) },
                { DriverTypeID.DownloadLorledorStar, typeof(DriverDownloadLorledorStar) },
                { DriverTypeID.RtIcpDas7017, typeof(DriverRtIcpDas7017) },
                { DriverTypeID.RtIcpDas7045, typeof(DriverRtIcpDas7045) },
            };
            foreach (var pair in classes)
            {
                Assert.IsType(pair.Value, DriverFactory.MakeDriver(pair.Key));
                // The config the factory makes carries back the same driver ID.
                Assert.Equal(pair.Key, DriverFactory.MakeConfig(pair.Key).DriverType.ID);
            }
            // DriverTypeID.None makes no driver.
            Assert.Null(DriverFactory.MakeDriver(DriverTypeID.None));

            ConfigDriverParamCollection p = DriverFactory.MakeConfig(DriverTypeID.RtLorledorApc).Parameters;
            Assert.Equal(new[] { "0", "60", "0", "0" }, new[] { p.get_Param("hold_time"), p.get_Param("sample_time"), p.get_Param("portable_enable"), p.get_Param("one_sec_data_update") });
            // The sampler reads its cycle count (parse failure sent 0 cycles before).
            p = DriverFactory.MakeConfig(DriverTypeID.RtLorledorActiveCountSampler).Parameters;
            Assert.Equal("1", p.get_Param(DriverRtLorledorActiveCountSampler.ParamNumberOfCyclesKey));
            p = DriverFactory.MakeConfig(DriverTypeID.RtLorledorManifoldController).Parameters;
            // Each of the 32 positions defaults to its own number as its location.
            Assert.Equal("32", p.get_Param("position_32_location"));
            p = DriverFactory.MakeConfig(DriverTypeID.RtLorledorMiniManifoldController).Parameters;
            Assert.Equal(new[] { "15", "600", "6", "6" }, new[] { p.get_Param("purge_time"), p.get_Param("sample_time"), p.get_Param("position_06_location"), p.get_Param("sequence_06_position") });
            // The mini multiplexer has four inputs and four relays, none assigned.
            p = DriverFactory.MakeConfig(DriverTypeID.RtLorledorMiniMultiplexer).Parameters;
            Assert.Equal("-None-", p.get_Param("analog_04_device"));
            Assert.False(p.Contains("analog_05_device"));
            // The relay status parameters exist but start empty.
            Assert.True(p.Contains("relay_04_status") && p.get_Param("relay_04_status").Length == 0);
            p = DriverFactory.MakeConfig(DriverTypeID.RtIcpDas7017).Parameters;
            // Eight analog inputs, numbered 01 to 08.
            Assert.True(p.Contains("analog_08_data_max") && !p.Contains("analog_09_data_max"));
            // The 7045's relays are one-based like its driver and setup form.
            p = DriverFactory.MakeConfig(DriverTypeID.RtIcpDas7045).Parameters;
            Assert.True(p.Contains("relay_01_status") && p.Contains("relay_16_status") && !p.Contains("relay_00_status"));
        }
    }
}
