using System;
using System.IO;
using System.Reflection;
using DortaTra.Database.Alarming;
using DortaTra.Database.DataSets;
using DortaTra.Database.Database;
using DortaTra.Database.Instrumentation;
using DortaTra.Database.Instrumentation.Devices;
using DortaTra.Database.Locations;
using DortaTra.Database.Properties;
using DortaTra.Database.Statuses;
using Xunit;

[assembly: CollectionBehavior(DisableTestParallelization = true)]

namespace DortaTra.Database.Tests
{
    /// <summary>
    /// A temporary copy of the new main database (empty_main.db3 from the build), opened through
    /// DatabaseServices.OpenMain with every service initialised in the client's start order. The
    /// services are static, so all test classes share it.
    /// </summary>
    public class DatabaseFixture : IDisposable
    {
        public string Folder { get; } = Path.Combine(Path.GetTempPath(), "dortatra-db-tests-" + Guid.NewGuid().ToString("N"));
        public string MainPath { get; }
        public bool LicenseValid { get; }

        public DatabaseFixture()
        {
            // The xunit host has no entry assembly, which DeploymentServices takes the program
            // version from; the client's version is set in its place (8.5, the schema's 805).
            typeof(Deployment.DeploymentServices).GetField("s_appVersion", BindingFlags.NonPublic | BindingFlags.Static)
                .SetValue(null, new Version(8, 5, 0));

            Directory.CreateDirectory(Folder);
            MainPath = Path.Combine(Folder, "main.db3");
            File.Copy(Path.Combine(AppDomain.CurrentDomain.BaseDirectory, "empty_main.db3"), MainPath);

            // As at the client's start: the licence first (no licence file and no dongle here,
            // so the free trial), then the database.
            LicenseValid = Licensing.LicenseMonitor.Validate();
            DatabaseServices.ResetLocationTableRows(MainPath);
            if (!DatabaseServices.OpenMain(MainPath))
            {
                throw new InvalidOperationException("OpenMain failed on " + MainPath);
            }
            PropertyManager.Init();
            UserServices.Init();
            InstrumentServices.Init();
            LocationServices.Init();
            DataSetServices.Init();
            DataSetListServices.Init();
            StatusServices.Init();
            AlarmServices.Init();
            ConnectionServices.Init();
            DriverServices.Init();
            InstrumentContactServices.Init();
        }

        public void Dispose()
        {
            DatabaseServices.CloseMain();
            System.Data.SQLite.SQLiteConnection.ClearAllPools();
            try { Directory.Delete(Folder, true); } catch (IOException) { }
        }
    }

    [CollectionDefinition("Database")]
    public class DatabaseCollection : ICollectionFixture<DatabaseFixture> { }
}
