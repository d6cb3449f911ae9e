using System;
using System.IO;
using System.Reflection;
using DortaTra.Database.Database;
using DortaTra.Database.DataSets;
using Xunit;

[assembly: CollectionBehavior(DisableTestParallelization = true)]

namespace DortaTra.WpfForms.Tests
{
    /// <summary>
    /// A temporary copy of empty_main.db3 opened as the client opens it; the services are static,
    /// so every test class shares it.
    /// </summary>
    public class MainDatabase : IDisposable
    {
        public string Folder { get; } = Path.Combine(Path.GetTempPath(), "dortatra-wpfforms-tests-" + Guid.NewGuid().ToString("N"));

        public MainDatabase()
        {
            // The xunit host has no entry assembly to take the program version from (schema 805).
            typeof(Deployment.DeploymentServices).GetField("s_appVersion", BindingFlags.NonPublic | BindingFlags.Static)
                .SetValue(null, new Version(8, 5, 0));
            Directory.CreateDirectory(Folder);
            string path = Path.Combine(Folder, "main.db3");
            File.Copy(Path.Combine(AppDomain.CurrentDomain.BaseDirectory, "empty_main.db3"), path);
            Database.Licensing.LicenseMonitor.Validate();
            DatabaseServices.ResetLocationTableRows(path);
            Assert.True(DatabaseServices.OpenMain(path));
            Database.Properties.PropertyManager.Init();
            UserServices.Init();
            Database.Instrumentation.Devices.InstrumentServices.Init();
            Database.Locations.LocationServices.Init();
            DataSetServices.Init();
            DataSetListServices.Init();
        }

        public void Dispose()
        {
            DatabaseServices.CloseMain();
            System.Data.SQLite.SQLiteConnection.ClearAllPools();
            try { Directory.Delete(Folder, true); } catch (IOException) { }
        }
    }

    [CollectionDefinition("Database")]
    public class DatabaseCollection : ICollectionFixture<MainDatabase> { }
}
