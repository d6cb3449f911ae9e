/*
 * Tests the instrument data cache and setting cache on SQL Server Compact files in a temporary
 * folder unique to each test. Configuration points the application folder there and adds provider
 * keys for both caches, and Record builds a one-channel DeviceRecord. The tests cover dropping
 * duplicate samples and paging, channels of several types, cleanup on a timer, dialect choice for
 * SQLExpress, and setting data that survives across sessions opened from one session factory.
 * xUnit builds a new instance for each test, so each test gets its own folder, and Dispose deletes
 * it.
 */
using System;
using System.Collections.Generic;
using System.IO;
using System.Linq;
using System.Threading;
using LORLEDOR.Cache.Instrument.Data;
using LORLEDOR.Cache.Instrument.Setting;
using LORLEDOR.Core;
using LORLEDOR.DataStructures;
using Xunit;

namespace LORLEDOR.Service.Tests
{
    public class CacheTests : IDisposable
    {
        /// <summary>
        /// A new GUID per instance keeps the database files of different tests apart.
        /// </summary>
        private readonly string folder = Path.Combine(Path.GetTempPath(), "lorledor-cache-" + Guid.NewGuid().ToString("N"));

        public void Dispose()
        {
            // Errors from deleting the folder are ignored, so cleanup never fails a test.
            try { Directory.Delete(folder, true); } catch (Exception) { }
        }

        /// <summary>
        /// Both caches on SQL Server Compact files (the SQLite stand-in) in a folder of their own.
        /// </summary>
        internal static ConfigurationProvider Configuration(string folder, string cacheDuration = null, string cleanupInterval = null)
        {
            // DefaultApplicationFolder is static and shared by everything that reads it. xUnit
            // runs the tests of one class one at a time, so setting it per test is enough to point
            // the caches at this folder.
            Utility.DefaultApplicationFolder = folder;
            var configuration = new ConfigurationProvider();
            foreach (var cache in new[] { "Instrument.Data.Cache.Database.", "Instrument.Setting.Cache.Database." })
            {
                configuration.Add(cache + "ProviderName", "System.Data.SqlServerCe.4.0");
                // The file name is the second dot-separated segment of the prefix:
                // "Instrument.Data.Cache.Database." gives "Data.sdf" and the setting prefix gives
                // "Setting.sdf".
                configuration.Add(cache + "FileName", cache.Split('.')[1] + ".sdf");
                configuration.Add(cache + "MaxBufferSize", "4096");
                configuration.Add(cache + "MaxSize", "4091");
            }
            // The optional keys are added only when given, so the cache's own defaults apply
            // otherwise.
            if (cacheDuration != null) configuration.Add("Instrument.Data.Cache.Database.CacheDuration", cacheDuration);
            if (cleanupInterval != null) configuration.Add("Instrument.Data.Cache.Database.CleanupInterval", cleanupInterval);
            return configuration;
        }

        /// <summary>
        /// The single channel's Value is the string form of value, and channelType applies to both
        /// the channel and its settings, which always have Id 1.
        /// </summary>
        internal static DeviceRecord Record(DateTime time, int location, string serialNumber, double value, string channelType = "Particle")
        {
            var settings = new ChannelSettings { Id = 1, ChannelType = channelType, Name = "0.5um", Label = "0.5", Enabled = true, Units = "counts" };
            return new DeviceRecord
            {
                TimeStamp = new DateTimeOffset(time),
                SampleTime = 60,
                Location = location,
                Type = "Streaming",
                InstrumentSettings = new DeviceSettings { SerialNumber = serialNumber, ModelName = "M", ProductName = "P", Location = location },
                InstrumentStatus = new DeviceStatus { Running = true, StatusList = new List<KeyValuePair<string, bool>> { new KeyValuePair<string, bool>("Flow", true) } },
                Channels = new List<IChannelRecord> { new DataStructures.ChannelRecord { Id = 1, ChannelType = channelType, Label = "0.5", Value = value.ToString(), Settings = settings } },
            };
        }

        [Fact]
        public void RecordDataBatch_KeepsOneSamplePerTimeAndLocation_AndPagesThemInOrder()
        {
            var start = new DateTime(2024, 3, 1, 10, 0, 0);
            using (var cache = new CacheController(Configuration(folder)))
            {
                // Location 5 gets minutes 0 to 4 with values 10 to 14 and a second record at
                // minute 0. Location 6 gets one record at minute 0.
                cache.RecordDataBatch(Enumerable.Range(0, 5).Select(i => Record(start.AddMinutes(i), 5, "SN-1", 10 + i))
                    .Concat(new[] { Record(start, 5, "SN-1", 99), Record(start, 6, "SN-2", 7) }).ToArray());
                // A later batch repeating a stored time is dropped as well.
                cache.RecordDataBatch(new[] { Record(start.AddMinutes(1), 5, "SN-1", 98) });

                // A count of 5, not 6, shows the repeated minute-0 sample was stored once.
                // Counting from minute 2 gives 3 (minutes 2, 3 and 4), so the start bound is
                // inclusive. Minutes 1 to 2 gives 2, so the end bound is inclusive as well.
                Assert.Equal(5, cache.GetRecordsCount(5));
                Assert.Equal(3, cache.GetRecordsCount(5, start.AddMinutes(2)));
                Assert.Equal(2, cache.GetRecordsCount(5, start.AddMinutes(1), start.AddMinutes(2)));

                // Oldest first, page 2 of size 2, gives the third and fourth records: minutes 2
                // and 3, values 12 and 13.
                var second = cache.GetRecords(5, null, null, false, 2, 2).ToArray();
                Assert.Equal(new[] { "12", "13" }, second.Select(r => r.Channels.Single().Value));
                Assert.Equal(start.AddMinutes(2), second[0].TimeStamp.Value.DateTime);
                Assert.Equal("SN-1", second[0].InstrumentSettings.SerialNumber);
                Assert.Equal("0.5um", second[0].Channels[0].Settings.Name);
                Assert.Contains(new KeyValuePair<string, bool>("Flow", true), second[0].InstrumentStatus.StatusList);

                // Newest first, page 1 of size 2, gives values 14 and 13.
                var newest = cache.GetRecords(5, null, null, true, 1, 2).ToArray();
                Assert.Equal(new[] { "14", "13" }, newest.Select(r => r.Channels.Single().Value));
                Assert.Single(cache.GetRecords(6));
                Assert.True(cache.RecordExists(start, 6));
                // GetInstruments returns the records as a base type, so they are cast to the data
                // cache's Instrument to read SerialNumber.
                Assert.Equal("SN-1", cache.GetInstruments(5).Cast<LORLEDOR.Cache.Instrument.Data.Instrument>().Single().SerialNumber);
            }
        }

        [Fact]
        public void RecordDataBatch_CachesAnalogAndDigitalChannelsBatchAfterBatch()
        {
            var start = new DateTime(2024, 3, 1, 10, 0, 0);
            using (var cache = new CacheController(Configuration(folder)))
            {
                // The second batch compares each module's channels with the cached ones.
                for (var i = 0; i < 2; i++)
                {
                    // Each location has its own module serial and channel type. The second pass
                    // meets channels that are already cached instead of new ones.
                    cache.RecordDataBatch(new[] { Record(start.AddSeconds(i), 1, "7017", 4, "Analog"), Record(start.AddSeconds(i), 2, "7045", 1, "Digital") });
                }

                Assert.Equal(2, cache.GetRecordsCount(1));
                Assert.Equal(2, cache.GetRecordsCount(2));
            }
        }

        [Fact]
        public void RecordDataBatch_UpdatesTheChannelOfTheRightTypeWhereTwoShareAnId()
        {
            var start = new DateTime(2024, 3, 1, 10, 0, 0);
            using (var cache = new CacheController(Configuration(folder)))
            {
                // Each record holds an Analog channel and a Digital channel that share Id 1. The
                // second record renames the digital one to D2.
                foreach (var (i, label) in new[] { (0, "D"), (1, "D2") })
                {
                    var record = Record(start.AddSeconds(i), 1, "7050", 1, "Analog");
                    var settings = new ChannelSettings { Id = 1, ChannelType = "Digital", Name = label, Label = label, Enabled = true, Units = "" };
                    record.Channels.Add(new DataStructures.ChannelRecord { Id = 1, ChannelType = "Digital", Label = label, Value = "1", Settings = settings });
                    cache.RecordDataBatch(new[] { record });
                }

                // The analog channel keeps its name while the digital one becomes D2, so the
                // update matched the channel on its type as well as its Id.
                var channels = cache.GetRecords(1, null, null, true, 1, 1).Single().Channels;
                Assert.Equal("0.5um", channels.Single(c => c.ChannelType == "Analog").Settings.Name);
                Assert.Equal("D2", channels.Single(c => c.ChannelType == "Digital").Settings.Name);
            }
        }

        [Fact]
        public void CleanupTimer_PurgesSamplesOlderThanTheCacheDuration()
        {
            // Sets a cache duration of 2 seconds and a cleanup interval of 1 second. The records'
            // time stamps are far older than 2 seconds.
            using (var cache = new CacheController(Configuration(folder, "00:00:02", "00:00:01")))
            {
                cache.RecordDataBatch(new[] { Record(new DateTime(2024, 3, 1, 10, 0, 0), 5, "SN-1", 1), Record(new DateTime(2024, 3, 1, 10, 1, 0), 5, "SN-1", 2) });
                Assert.Equal(2, cache.GetRecordsCount(5));

                // Polls every 250 ms for up to 10 seconds instead of sleeping a fixed time,
                // because the timer's firing time varies.
                var deadline = DateTime.Now.AddSeconds(10);
                while (cache.GetRecordsCount(5) > 0 && DateTime.Now < deadline)
                {
                    Thread.Sleep(250);
                }

                Assert.Equal(0, cache.GetRecordsCount(5));
                Assert.Empty(cache.GetRecords(5));
            }
        }

        [Fact]
        public void SQLExpressProvider_ConfiguresBothCachesWithTheSqlServerDialect()
        {
            // No database file is involved; only the session factory configuration is built and
            // inspected.
            var configuration = new ConfigurationProvider();
            foreach (var cache in new[] { "Instrument.Data.Cache.Database.", "Instrument.Setting.Cache.Database." })
            {
                configuration.Add(cache + "ProviderName", "SQLExpress");
                configuration.Add(cache + "SQLExpress.ConnectionString", @"Server=.\SQLEXPRESS;Database=Cache;Integrated Security=True");
            }

            // The dialect property is compared as the dialect type's assembly-qualified name.
            var dialect = typeof(NHibernate.Dialect.MsSql2008Dialect).AssemblyQualifiedName;
            Assert.Equal(dialect, new LORLEDOR.Cache.Instrument.Data.DatabaseSessionFactory(configuration).Configuration.GetProperty(NHibernate.Cfg.Environment.Dialect));
            Assert.Equal(dialect, new LORLEDOR.Cache.Instrument.Setting.DatabaseSessionFactory(configuration).Configuration.GetProperty(NHibernate.Cfg.Environment.Dialect));
        }

        [Fact]
        public void SettingCache_KeepsConnectionsAndInstrumentsAcrossSessions()
        {
            var configuration = Configuration(folder);
            var factory = new SettingCacheFactory();
            // One factory serves all four sessions below, so later sessions read what earlier ones
            // committed.
            factory.Initialize(new LORLEDOR.Cache.Instrument.Setting.DatabaseSessionFactory(configuration).BuildSessionFactory(true));

            Guid connectionId;
            using (var cache = factory.CreateSettingCache())
            {
                var collector = cache.CreateDataCollector("Node A");
                var connection = cache.CreateConnection("Bench", cache.CreateConnectionType("DCON_TCP"), collector,
                    new List<KeyValuePair<string, string>> { new KeyValuePair<string, string>("IPAddress", "127.0.0.1"), new KeyValuePair<string, string>("Port", "4001") });
                cache.CreateInstrument("7", connection, new List<KeyValuePair<string, string>> { new KeyValuePair<string, string>("Serial Number", "ABC") });
                connectionId = connection.Id;
                // The data is committed before the session is disposed, and the next session reads
                // it back.
                cache.Commit();
            }

            using (var cache = factory.CreateSettingCache())
            {
                Assert.Equal("Node A", cache.SelectDataCollector().Name);
                var connection = cache.SelectConnections().Single();
                Assert.Equal(connectionId, connection.Id);
                Assert.Equal("Bench", connection.Name);
                Assert.Equal("DCON_TCP", connection.ConnectionType.Name);
                Assert.Contains(connection.ConnectionSetting.Settings, s => s.Name.Value == "Port" && s.Value.Value == "4001");

                var instrument = cache.SelectInstruments(connectionId: connectionId).Single();
                // The location given to CreateInstrument is stored as the "Location Number"
                // setting.
                Assert.Contains(instrument.InstrumentSetting.Settings, s => s.Name.Value == "Location Number" && s.Value.Value == "7");
                // Assert.Same expects the two queries in one session to return the very same
                // tracked object.
                Assert.Same(instrument, cache.SelectInstruments(location: "7", serialNumber: "ABC").Single());
                Assert.Empty(cache.SelectInstruments(location: "8"));
            }

            // Deleting a connection deletes its instruments first.
            using (var cache = factory.CreateSettingCache())
            {
                // Only the Id is set, so DeleteConnection finds the connection by its Id.
                Assert.True(cache.DeleteConnection(new Connection { Id = connectionId }));
                cache.Commit();
            }

            using (var cache = factory.CreateSettingCache())
            {
                // The instruments are gone along with their connection.
                Assert.Empty(cache.SelectConnections());
                Assert.Empty(cache.SelectInstruments());
            }
        }
    }
}
