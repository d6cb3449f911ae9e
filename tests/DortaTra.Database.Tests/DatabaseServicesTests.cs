/*
 * Checks the shared database fixture after start-up, and the mapping of old database file names to
 * SQLite ones. The opened main database must be at schema 805 and not an archive, and services
 * must have loaded the seeded rows. The extension must be swapped whatever its case.
 */
using System;
using DortaTra.Database.Database;
using DortaTra.Database.Locations;
using DortaTra.Database.Properties;
using Xunit;

namespace DortaTra.Database.Tests
{
    [Collection("Database")]
    public class DatabaseServicesTests
    {
        readonly DatabaseFixture m_db;
        public DatabaseServicesTests(DatabaseFixture db) { m_db = db; }

        [Fact]
        public void NewDatabaseOpensCurrentAndEveryServiceLoads()
        {
            Assert.True(DatabaseServices.DB.Main.IsOpen());
            Assert.Equal(805, DatabaseServices.DB.Main.Version);
            Assert.False(DatabaseServices.DB.Main.IsArchive());
            Assert.Equal(999, LocationServices.Items.Count);
            Assert.Equal("LOC007", LocationServices.Items[7].NameShort);
            Assert.Equal(2, UserServices.Items.Count);
            Assert.Equal("5000", PropertyManager.Get("web_server_port", ""));
        }

        [Fact]
        public void AccessPathsGetTheSQLiteExtensionWhateverTheirCase()
        {
            // Only the extension changes, and the rest of the path keeps its case: .mdb becomes
            // .db3 and .dat becomes .da3.
            Assert.Equal("/data/main.db3", DatabaseServices.GetSQLitePath("/data/main.mdb"));
            Assert.Equal("/data/MAIN.db3", DatabaseServices.GetSQLitePath("/data/MAIN.MDB"));
            Assert.Equal("/data/ARCH.da3", DatabaseServices.GetSQLitePath("/data/ARCH.DAT"));
        }
    }
}
