using System;
using System.IO;
using System.Reflection;
using DortaTra.Database;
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

namespace Instrumentation.Tests
{
    /// <summary>
    /// A temporary copy of the new main database opened as the client opens it (free-trial
    /// licence, then the services in start order). The services are static, so tests share it.
    /// </summary>
    public class DatabaseFixture : IDisposable
    {
        public string Folder { get; } = Path.Combine(Path.GetTempPath(), "instrumentation-tests-" + Guid.NewGuid().ToString("N"));

        public DatabaseFixture()
        {
            // The xunit host has no entry assembly to take the program version from.
            typeof(Deployment.DeploymentServices).GetField("s_appVersion", BindingFlags.NonPublic | BindingFlags.Static)
                .SetValue(null, new Version(8, 5, 0));
            Directory.CreateDirectory(Folder);
            string main = Path.Combine(Folder, "main.db3");
            File.Copy(Path.Combine(AppDomain.CurrentDomain.BaseDirectory, "empty_main.db3"), main);
            DortaTra.Database.Licensing.LicenseMonitor.Validate();
            DatabaseServices.ResetLocationTableRows(main);
            if (!DatabaseServices.OpenMain(main))
                throw new InvalidOperationException("OpenMain failed on " + main);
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
