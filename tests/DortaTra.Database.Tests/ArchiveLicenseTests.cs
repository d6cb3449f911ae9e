/*
 * Checks archive handling and licensing against the shared database fixture. The archive test
 * creates an archive from the main database, opens it in place of Data, closes it so Data is Main
 * again, refuses the main file as an archive, and compacts main. The licence tests check the
 * free-trial startup licence and the LicenseStatus validity rules. FileLicense builds a licence
 * that is valid as a file read for this machine, and each check then changes one field of it.
 */
using System;
using System.IO;
using DortaTra.Database.Database;
using DortaTra.Database.Licensing;
using Xunit;

namespace DortaTra.Database.Tests
{
    [Collection("Database")]
    public class ArchiveLicenseTests
    {
        /// <summary>
        /// Kept for the fixture's folder, main path and licence result.
        /// </summary>
        readonly DatabaseFixture m_db;
        public ArchiveLicenseTests(DatabaseFixture db) { m_db = db; }

        [Fact]
        public void AnArchiveKeepsOnlyDataTablesOpensAsArchiveAndMainCompacts()
        {
            string sArchive = Path.Combine(m_db.Folder, "archive1.da3");
            // Creating an archive leaves the main database open.
            Assert.True(DatabaseServices.CreateArchive(DatabaseServices.DB.Main, sArchive).HasSucceeded);
            Assert.True(DatabaseServices.DB.Main.IsOpen());

            Assert.True(DatabaseServices.OpenArchive(sArchive));
            // The archive holds the data tables but not the account tables.
            Assert.True(DatabaseServices.DB.Data.IsArchive());
            Assert.True(DatabaseServices.DB.Data.HasTable("data_point"));
            Assert.False(DatabaseServices.DB.Data.HasTable("user_account"));
            Assert.True(DatabaseServices.CloseArchive());
            // After closing, Data is again the very same object as Main.
            Assert.Same(DatabaseServices.DB.Main, DatabaseServices.DB.Data);

            // The main database is refused as an archive (an exception unless a handler of
            // ErrorOccurred turns it off).
            Assert.Throws<InvalidOperationException>(() => DatabaseServices.OpenArchive(m_db.MainPath));
            Assert.True(DatabaseServices.DB.Main.IsOpen());
            // Compacting main onto its own path succeeds.
            Assert.True(DatabaseServices.Compact(DatabaseServices.DB.Main, m_db.MainPath));
        }

        [Fact]
        public void WithoutLicenceFileOrDongleTheFreeTrialIsValidButLimited()
        {
            // The fixture's licence check passed with only the free trial available.
            Assert.True(m_db.LicenseValid);
            LicenseSettings trial = LicenseMonitor.StartupLicense;
            Assert.Equal(LicenseTypes.FreeTrial, trial.LicenseType);
            Assert.Equal(LicenseSettings.LicenseSourceType.None, trial.LicenseSource);
            // The trial allows no real-time instruments.
            Assert.Equal(0, trial.MaxRealTimeInstruments);
            Assert.True(trial.IsOptionLicensed(LmsLicenseOptions.DataTables));
            Assert.True(trial.IsOptionLicensed(LmsLicenseOptions.Graphs));
            Assert.True(trial.IsOptionLicensed(LmsLicenseOptions.ParticleStdReports));
            // This is why AlarmTests calls the evaluation methods directly.
            Assert.False(trial.IsOptionLicensed(LmsLicenseOptions.AlarmTriggers));
            Assert.False(trial.IsOptionLicensed(LmsLicenseOptions.Maps));

            // The machine ID comes from this machine even without WMI, and stays the same.
            Assert.NotEqual(string.Empty, LicenseServices.MachineID);
            Assert.Equal(LicenseServices.MachineID, LicenseServices.MachineID);
        }

        /// <summary>
        /// Starts from the fetched licence and marks it as a validly read file for this machine;
        /// the first check shows this baseline is valid.
        /// </summary>
        static LicenseSettings FileLicense()
        {
            LicenseSettings settings = LicenseServices.FetchLicense();
            settings.LicenseSource = LicenseSettings.LicenseSourceType.File;
            settings.ValidLicenseFileRead = true;
            settings.MachineID = LicenseServices.MachineID;
            return settings;
        }

        [Fact]
        public void ALicenceIsInvalidWhenExpiredForAnotherProductUnreadOrForAnotherMachine()
        {
            Assert.True(new LicenseStatus(FileLicense()).IsValid());

            LicenseSettings expired = FileLicense();
            expired.ExpirationDateEnabled = true;
            // Expiry counts only with ExpirationDateEnabled set; a date of yesterday makes the
            // licence expired and invalid.
            expired.ExpirationDate = DateTime.Now.AddDays(-1);
            Assert.True(new LicenseStatus(expired).HasExpired());
            Assert.False(new LicenseStatus(expired).IsValid());

            LicenseSettings otherProduct = FileLicense();
            otherProduct.Product = ProductTypes.DortaTra_v5;
            Assert.False(new LicenseStatus(otherProduct).IsValid());

            // A file whose checksum failed is not read validly.
            LicenseSettings badChecksum = FileLicense();
            badChecksum.ValidLicenseFileRead = false;
            Assert.False(new LicenseStatus(badChecksum).IsValid());

            LicenseSettings otherMachine = FileLicense();
            // A machine ID other than this machine's makes the licence invalid.
            otherMachine.MachineID = "12345";
            Assert.False(new LicenseStatus(otherMachine).IsValid());
            // Null settings are reported invalid rather than throwing.
            Assert.False(new LicenseStatus(null).IsValid());
        }
    }
}
