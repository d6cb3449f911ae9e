/*
 * Chooses an instrument driver for a connection by scanning driver assemblies through a file
 * manager, filtering the types by connection type and probing each candidate on the connection.
 * Discovered types are cached lazily behind DriverTypes, though GetDrivers asks the file manager
 * again on each call. A driver named in the instrument's settings is tried first. Otherwise each
 * candidate is loaded, its compatibility check runs on the connection's low-priority queue while
 * the caller waits, and the best answer at or above the configured compatibility level wins. Two
 * exception types are declared for driver failures.
 */
using LORLEDOR.Dynamic.FileManager;
using LORLEDOR.Core;
using LORLEDOR.Communication;
using LORLEDOR.DataStructures;
using System;
using System.Collections.Generic;
using System.Linq;
using System.Reflection;
using System.Threading;

namespace LORLEDOR.Instrument.Driver
{
    public class DriverManager : IDriverManager
    {
        #region Defines

        #region Constants

        /// <summary>
        /// Wildcard file name pattern handed to the file manager; only assemblies matching it are
        /// searched for IDriver types.
        /// </summary>
        private const string FilePattern = "LORLEDOR.Instrument.Driver.*.dll";

        #endregion Constants

        #region Members

        private IConfigurationProvider configurationProvider;
        private IFileManager fileManager;
        private IList<Tuple<Type, Assembly>> driverTypes;

        /// <summary>
        /// Minimum compatibility a probed driver must report to be chosen; the constructor replaces
        /// this default with the configuration's runtime level.
        /// </summary>
        private CompatibilityMatch compatibilityLevel = CompatibilityMatch.MANUFACTURER;

        /// <summary>
        /// These lists are matched against a type's simple Name, not its full name, so a type is
        /// probed for a connection type only when named exactly as listed.
        /// </summary>
        private List<String> dconDriverNames = new List<String>() { "Dcon7017Driver", "Dcon7045Driver", "Dcon7052Driver", "Dcon7067Driver", "Dcon7017mCDriver" };
        private List<String> modbusDriverNames = new List<String>() { "ModbusDriver", "ManifoldDriver" };
        private List<String> socketDriverNames = new List<String>() { "SocketDriver" };

        #endregion

        #endregion Members

        #region Constructors

        public DriverManager(IConfigurationProvider configuration)
        {
            this.configurationProvider = configuration;
            compatibilityLevel = configurationProvider.GetRuntimeCompatibilityLevel();
            fileManager = new FileManager();
        }

        #endregion

        #region Properties

        /// <summary>
        /// Scans on first read and caches the result; an empty list from a failed scan is cached
        /// too, so later reads do not retry.
        /// </summary>
        public IList<Tuple<Type, Assembly>> DriverTypes
        {
            get
            {
                if (driverTypes == null)
                {
                    driverTypes = GetDriverTypes();
                }
                return driverTypes;
            }
            protected set
            {
                driverTypes = value;
            }
        }

        #endregion

        #region Methods

        #region Public

        /// <summary>
        /// Returns a loaded driver, or null when no candidate reports a compatibility at or above
        /// compatibilityLevel.
        /// </summary>
        public IDriver FindCompatibleDriver(ICommunicationConnection connection, IInstrument instrument, int instrumentAddress)
        {
            object compatibleLock = new Object();
            var matchingObjects = new List<KeyValuePair<CompatibilityMatch, IDriver>>();
            // A null instrument, or one without a setting named "DataCollector Driver", skips
            // straight to probing all candidates.
            var preAssignedDriver = instrument?.InstrumentSetting.Settings.FirstOrDefault(st => st.Name.Value == "DataCollector Driver");

            if (preAssignedDriver != null)
            {
                // The setting's value is compared, case-sensitively, with the simple name of each
                // driver type allowed for this connection type.
                var driver = GetDrivers(connection.ConnectionStructure.ConnectionType).FirstOrDefault(dr => dr.Item1.Name.Equals(preAssignedDriver.Value.Value));
                if (driver != null)
                {
                    // Any failure here, including a type that does not cast to IDriver, falls
                    // through to the probing loop below.
                    try
                    {
                        IDriver driverObject = Activator.CreateInstance(driver.Item1) as IDriver;
                        driverObject.LoadDriver(connection, instrumentAddress);
                        return driverObject;
                    }
                    catch (Exception)
                    {
                        //Nothing to be done. Fallback to brute force
                    }
                }
            }

            foreach (Tuple<Type, Assembly> item in GetDrivers(connection.ConnectionStructure.ConnectionType))
            {
                // A driver that fails to be created or loaded is skipped and the next candidate is
                // tried.
                try
                {
                    IDriver driverObject = Activator.CreateInstance(item.Item1) as IDriver;
                    driverObject.LoadDriver(connection, instrumentAddress);
                    // Taking the lock before enqueueing keeps the queued probe from pulsing before
                    // this thread waits; Monitor.Wait releases the lock so the probe can take it.
                    lock (compatibleLock)
                    {
                        // The timeout grows with the number of instruments on the connection, e.g.
                        // 3 instruments give (3 + 2) * 2000 = 10000 ms, used both for the queue
                        // item and for this thread's wait.
                        int waitForResponseTimeInMilliseconds = ((connection.Instruments.Count + 2) * 2000);
                        QueueItem queueItem = new QueueItem(() =>
                        {
                            try
                            {
                                // Runs from the connection's queue rather than on the calling
                                // thread, so the probe is ordered with other queued work on the
                                // connection.
                                CompatibilityMatch compatibility = driverObject.GetDriverCompatibility(typeof(ModbusCommunicationException));
                                if (compatibility != CompatibilityMatch.NONE)
                                {
                                    lock (compatibleLock)
                                    {
                                        matchingObjects.Add(new KeyValuePair<CompatibilityMatch, IDriver>(compatibility, driverObject));
                                    }
                                }
                            }
                            catch (Exception)
                            {
                                //Nothing to be done.
                            }
                            finally
                            {
                                // Pulsing in finally wakes the waiting caller whether the probe
                                // matched, returned NONE or threw, so it need not sit out the full
                                // timeout.
                                lock (compatibleLock)
                                {
                                    Monitor.PulseAll(compatibleLock);
                                }
                            }
                        }, waitForResponseTimeInMilliseconds);
                        connection.LowPriorityEnQueue(queueItem);
                        // Candidates are probed one at a time; the loop moves on after a pulse or
                        // after the timeout, whichever comes first.
                        Monitor.Wait(compatibleLock, waitForResponseTimeInMilliseconds);
                    }
                }
                catch (Exception)
                {
                }
            }

            // Keeps only matches at or above the configured minimum and takes the highest. When
            // none qualify, the default pair gives a null driver rather than an exception.
            // The lock keeps a late answer from being added while the list is read.
            lock (compatibleLock)
            {
                KeyValuePair<CompatibilityMatch, IDriver> Response = matchingObjects.Where(mo => mo.Key >= compatibilityLevel).OrderByDescending(mo => mo.Key).FirstOrDefault();
                return Response.Value;
            }
        }

        #endregion

        #region Private 

        /// <summary>
        /// Any exception from the scan yields an empty list, so FindCompatibleDriver then has no
        /// candidates and returns null.
        /// </summary>
        private IList<Tuple<Type, Assembly>> GetDriverTypes()
        {
            try
            {
                return fileManager.GetAssemblyTypes<IDriver>(FilePattern).ToList();
            }
            catch (Exception)
            {
                //No need to notify the user of an inuffcient configuration.
            }
            return new List<Tuple<Type, Assembly>>();
        }

        /// <summary>
        /// Connection types without a name list get every discovered driver type as a candidate.
        /// </summary>
        private IList<Tuple<Type, Assembly>> GetDrivers(ConnectionTypes connectionType)
        {
            List<String> driverNames = GetDriverNames(connectionType);
            if (driverNames == null)
                return GetDriverTypes();
            return GetDriverTypes().Where(dt => driverNames.Contains(dt.Item1.Name)).ToList();
        }

        /// <summary>
        /// DCON, Modbus and socket connection types, over serial or TCP, each map to one shared
        /// list; any other type maps to null.
        /// </summary>
        private List<String> GetDriverNames(ConnectionTypes connectionType)
        {
            switch (connectionType)
            {

                case ConnectionTypes.DCON_SERIAL:
                case ConnectionTypes.DCON_TCP:
                    return dconDriverNames;
                case ConnectionTypes.MODBUS_SERIAL:
                case ConnectionTypes.MODBUS_SERIAL_PORT:
                case ConnectionTypes.MODBUS_TCP:
                    return modbusDriverNames;
                case ConnectionTypes.SOCKET_SERIAL:
                case ConnectionTypes.SOCKET_TCP:
                    return socketDriverNames;
                default:
                    return null;
            }
        }

        #endregion Private

        #endregion Methods
    }

    #region Defines

    /// <summary>
    /// Exception for driver failures, with overloads that build the message through string.Format.
    /// </summary>
    [Serializable]
    public class InstrumentDriverException : Exception
    {
        #region Constructors

        public InstrumentDriverException() : base() { }
        public InstrumentDriverException(string message) : base(message) { }
        public InstrumentDriverException(string format, params object[] args) : base(string.Format(format, args)) { }
        public InstrumentDriverException(string message, Exception innerException) : base(message, innerException) { }
        public InstrumentDriverException(string format, Exception innerException, params object[] args) : base(string.Format(format, args), innerException) { }
        protected InstrumentDriverException(System.Runtime.Serialization.SerializationInfo info, System.Runtime.Serialization.StreamingContext context) : base(info, context) { }

        #endregion Constructors
    }

    /// <summary>
    /// Subtype of InstrumentDriverException for a driver that cannot be found.
    /// </summary>
    [Serializable]
    public class InstrumentDriverNotFoundException : InstrumentDriverException
    {
        #region Constructors

        public InstrumentDriverNotFoundException() : base() { }
        public InstrumentDriverNotFoundException(string message) : base(message) { }
        public InstrumentDriverNotFoundException(string format, params object[] args) : base(string.Format(format, args)) { }
        public InstrumentDriverNotFoundException(string message, Exception innerException) : base(message, innerException) { }
        public InstrumentDriverNotFoundException(string format, Exception innerException, params object[] args) : base(string.Format(format, args), innerException) { }
        protected InstrumentDriverNotFoundException(System.Runtime.Serialization.SerializationInfo info, System.Runtime.Serialization.StreamingContext context) : base(info, context) { }

        #endregion Constructors
    }
    #endregion Defines

}
