/*
 * Holds one process-wide instrument controller and a table from instrument point Id to data
 * collector driver. The static constructor clears leftover data folders under the application
 * folder, builds the data and setting caches and the controller, then on Windows grants the world
 * SID full control of those folders. Connections register through RegisterConnection, so each
 * driver added on a connection is stored by its point's Id. Removing the driver or the connection
 * removes its instrument and table entry. When the controller replaces an instrument point, the
 * table's driver receives the new point.
 */
using System;
using System.Collections.Generic;
using System.Configuration;
using System.IO;
using System.Linq;
using System.Security.AccessControl;
using System.Security.Principal;
using System.Threading.Tasks;
using System.Windows.Forms;
using DortaTra.Instrumentation.IO.DataCollector;
using DortaTra.Instrumentation.Drivers.Lorledor.DataCollector;

namespace ExpressDconTester.ExpressWrappers
{
    public class InstrumentControllerService
    {
        #region Private Data Members

        private static readonly LORLEDOR.Instruments.InstrumentController instrumentController;
        /// <summary>
        /// Maps an instrument point's Id to the driver using it. AddDriver fills it, RemoveDriver
        /// empties it, and it is read when the controller replaces a point.
        /// </summary>
        private static readonly IDictionary<Guid, DriverRtDataCollectorBase> driverDictionary;
        #endregion Private Data Members

        #region Constructors

        static InstrumentControllerService()
        {
            var configurationProvider = new LORLEDOR.Core.ConfigurationProvider(ConfigurationManager.AppSettings);

            // Without the setting the folder keeps the library's default name.
            var lorledorRootDirectoryName = configurationProvider["LORLEDOR.Core.ApplicationFolder"] ?? LORLEDOR.Core.Utility.DefaultApplicationFolder;
            var allUserDirectory = Environment.GetFolderPath(Environment.SpecialFolder.CommonApplicationData);

            // A rooted folder setting is used as is, and a relative one is placed under the
            // startup path. Path.Combine returns a rooted second argument unchanged, so a rooted
            // setting also makes the all-users path below the same folder.
            var localLorledorSubFolderName = Path.IsPathRooted(lorledorRootDirectoryName)
                ? lorledorRootDirectoryName
                : Path.Combine(Application.StartupPath, lorledorRootDirectoryName);

            var allUserLorledorSubFolderName = Path.Combine(allUserDirectory, lorledorRootDirectoryName);

            //remove any left over files in the lorledor domain at location in bin and program data;
            //only folders inside the application folder are deleted
            if (Directory.Exists(localLorledorSubFolderName) && IsInsideApplicationFolder(localLorledorSubFolderName))
            {
                Directory.Delete(localLorledorSubFolderName, true);
            }
            if (Directory.Exists(allUserLorledorSubFolderName) && IsInsideApplicationFolder(allUserLorledorSubFolderName))
            {
                // The all-users folder is deleted only when its full path lies under the startup
                // path, such as when a rooted setting points inside the application folder.
                Directory.Delete(allUserLorledorSubFolderName, true);
            }

            LORLEDOR.Core.Utility.DefaultApplicationFolder = lorledorRootDirectoryName;

            // The data and setting caches each get a session factory built from the same
            // configuration before the controller is constructed with both.
            var dataCacheFactory = new LORLEDOR.Cache.Instrument.Data.DataCacheFactory();
            var dataDbSessionFactory = new LORLEDOR.Cache.Instrument.Data.DatabaseSessionFactory(configurationProvider);
            dataCacheFactory.Initialize(dataDbSessionFactory.BuildSessionFactory(true));

            var settingCacheFactory = new LORLEDOR.Cache.Instrument.Setting.SettingCacheFactory();
            var settingDbSessionFactory = new LORLEDOR.Cache.Instrument.Setting.DatabaseSessionFactory(configurationProvider);
            settingCacheFactory.Initialize(settingDbSessionFactory.BuildSessionFactory(true));

            instrumentController = new LORLEDOR.Instruments.InstrumentController(configurationProvider, new LoggerMock(),
                settingCacheFactory,
                dataCacheFactory);

            instrumentController.MessageReceived += message => { };
            // Lets a replacement point reach the driver in driverDictionary that holds the same
            // Id.
            instrumentController.InstrumentPointReplaced += InstrumentPointReplace;
            // Created before the platform check below, so the table exists on every platform.
            driverDictionary = new Dictionary<Guid, DriverRtDataCollectorBase>();

            // Folder access rules exist on Windows only.
            if (Environment.OSVersion.Platform != PlatformID.Win32NT)
            {
                return;
            }
            if (Directory.Exists(localLorledorSubFolderName))
            {
                var directoryInfo = new DirectoryInfo(localLorledorSubFolderName);
                var directorySecurity = directoryInfo.GetAccessControl();
                var everyone = new SecurityIdentifier(WellKnownSidType.WorldSid, null);
                // Grants the world SID full control of the folder, inherited by the folder's
                // direct subfolders and files but not propagated further down.
                directorySecurity.AddAccessRule(new FileSystemAccessRule(everyone, FileSystemRights.FullControl,
                    InheritanceFlags.ContainerInherit | InheritanceFlags.ObjectInherit, PropagationFlags.NoPropagateInherit, AccessControlType.Allow));

                directoryInfo.SetAccessControl(directorySecurity);
            }
            if (Directory.Exists(allUserLorledorSubFolderName))
            {
                var directoryInfo = new DirectoryInfo(allUserLorledorSubFolderName);
                var directorySecurity = directoryInfo.GetAccessControl();
                var everyone = new SecurityIdentifier(WellKnownSidType.WorldSid, null);
                directorySecurity.AddAccessRule(new FileSystemAccessRule(everyone, FileSystemRights.FullControl,
                    InheritanceFlags.ContainerInherit | InheritanceFlags.ObjectInherit, PropagationFlags.NoPropagateInherit, AccessControlType.Allow));

                directoryInfo.SetAccessControl(directorySecurity);
            }
        }

        #endregion Constructors

        #region Public Static Methods

        /// <summary>
        /// Calling it forces the static constructor to run, which does all the setup; it always
        /// returns true.
        /// </summary>
        public static bool InitializeControllerService()
        {
            return true;
        }

        public static LORLEDOR.Instruments.InstrumentController InstrumentController => instrumentController;

        public static LORLEDOR.Instrument.Class.IInstrumentPoint AddInstrument(string location,
            LORLEDOR.Communication.IConnectionPoint connection, IEnumerable<KeyValuePair<string, string>> settings)
        {
            try
            {
                // Runs the call on a task and waits for it. Wait wraps a failure in an
                // AggregateException, so the inner exception is rethrown to give callers the
                // original type, such as the InvalidLocationException that the data collector
                // connection catches.
                var task = Task.Factory.StartNew(() => InstrumentController.AddInstrument(location, connection, settings));
                task.Wait();
                return task.Result;
            }
            catch (Exception e)
            {
                throw (e.InnerException);
            }
        }

        public static bool RemoveInstrument(LORLEDOR.Instrument.Class.IInstrumentPoint instrumentPoint)
        {
            // Unlike AddInstrument, a failure here surfaces as the AggregateException from Wait.
            var task = Task.Factory.StartNew(() => InstrumentController.RemoveInstrument(instrumentPoint));
            task.Wait();
            return task.Result;
        }

        public static bool StartInstrument(Guid instrumentId)
        {
            try
            {
                // Any exception is swallowed and reported as false, the same as an unsuccessful
                // start; StopInstrument behaves the same way.
                return InstrumentController.StartInstrument(instrumentId);
            }
            catch (Exception)
            {
            }
            return false;
        }

        public static bool StopInstrument(Guid instrumentId)
        {
            try
            {
                return InstrumentController.StopInstrument(instrumentId);
            }
            catch (Exception)
            {
            }
            return false;
        }

        /// <summary>
        /// Called from the data collector connection's constructor, before the derived class has
        /// set its ConnectionPoint.
        /// </summary>
        public static void RegisterConnection(IoConnDataCollectorBase connection)
        {
            connection.OnDriverAdded += AddDriver;
            connection.OnDriverRemoved += RemoveDriver;
        }

        public static void UnRegisterConnection(IoConnDataCollectorBase connection)
        {
            // Each queued driver's instrument and table entry is removed first; RemoveDriver skips
            // drivers without an instrument point.
            foreach (DriverRtDataCollectorBase driver in connection.Drivers)
            {
                RemoveDriver(driver);
            }
            connection.OnDriverAdded -= AddDriver;
            connection.OnDriverRemoved -= RemoveDriver;
        }

        #endregion Public Static Methods

        #region Public Instance Methods

        /// <summary>
        /// True when the controller already has any instrument at that location; the connection's
        /// location search steps past such locations.
        /// </summary>
        public static bool IsLocationInUse(int location)
        {
            return InstrumentController.FindInstruments(location).Any();
        }

        #endregion Public Instance Methods

        #region Private Methods

        private static bool IsInsideApplicationFolder(string path)
        {
            // A trailing separator is appended so that a sibling folder sharing the prefix does
            // not match: with startup path C:\App, C:\App\Data matches but C:\AppData does not.
            // Case is ignored.
            var applicationFolder = Path.GetFullPath(Application.StartupPath).TrimEnd(Path.DirectorySeparatorChar) + Path.DirectorySeparatorChar;
            return Path.GetFullPath(path).StartsWith(applicationFolder, StringComparison.OrdinalIgnoreCase);
        }

        private static void InstrumentPointReplace(LORLEDOR.Instrument.Class.IInstrumentPoint instrumentPoint)
        {
            if (driverDictionary.ContainsKey(instrumentPoint.Id))
            {
                driverDictionary[instrumentPoint.Id].InstrumentPoint = instrumentPoint;
            }
        }

        private static void AddDriver(DriverRtDataCollectorBase dcDriver)
        {
            // Dictionary.Add throws on a duplicate Id, so two drivers cannot share one instrument
            // point in the table.
            driverDictionary.Add(dcDriver.InstrumentPoint.Id, dcDriver);
        }

        private static void RemoveDriver(DriverRtDataCollectorBase dcDriver)
        {
            // Drivers whose instrument add failed have no point and are left alone.
            if (dcDriver.InstrumentPoint != null)
            {
                instrumentController.RemoveInstrument(dcDriver.InstrumentPoint);
                driverDictionary.Remove(dcDriver.InstrumentPoint.Id);
            }
        }

        #endregion Private Methods
    }
}
