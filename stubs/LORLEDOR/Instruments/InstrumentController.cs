// Stands in for InstrumentController of the absent LORLEDOR.Instruments library, written from its
// callers (005's InstrumentControllerService and IoConn* connections, 015's DataCollector): it keeps
// the connections and instrument points, persists them in the setting cache, builds ICP DAS points
// on DCON connections (031's codec) and ApexZ points on websocket connections with the driver that
// 017's DriverManager finds, and hands the points' samples and messages up.
// The caches (009, 014), the driver manager (017), the websocket connection (025) and 031 build on
// this assembly, so they are reached late bound: the setting cache through its own methods
// (CreateConnection, SelectInstruments, ...), the others by type name.
using System;
using System.Collections.Generic;
using System.Linq;
using LORLEDOR.Communication;
using LORLEDOR.Core;
using LORLEDOR.DataStructures;
using LORLEDOR.Instrument.Class;
using LORLEDOR.Instrument.Class.IcpDas_7017;
using LORLEDOR.Instrument.Class.IcpDas_7045;

namespace LORLEDOR.Instruments
{
    public class InstrumentController : IDisposable
    {
        public const string InstrumentPointSettingKey = "DataCollector InstrumentPoint";
        public const string LocationSettingKey = "Location Number";
        public const string DriverManagerType = "LORLEDOR.Instrument.Driver.DriverManager, LORLEDOR.Instrument.Driver";
        public const string WebSocketConnectionType = "LORLEDOR.Communication.Socket.WebSocketConnection, LORLEDOR.Communication.Socket";

        private readonly IConfigurationProvider configurationProvider;
        private readonly ILogger logger;
        private readonly object settingCacheFactory;
        private readonly object dataCacheFactory;
        private readonly List<ConnectionPoint> connections = new List<ConnectionPoint>();
        private readonly Dictionary<Guid, object> cachedInstruments = new Dictionary<Guid, object>();
        private readonly object controllerLock = new object();
        private object driverManager;
        private string nodeName;

        /// <summary>
        /// The cache factories are those of 014 (SettingCacheFactory) and 009 (DataCacheFactory);
        /// without a setting cache factory nothing outlives the controller.
        /// </summary>
        public InstrumentController(IConfigurationProvider configurationProvider, ILogger logger, object settingCacheFactory, object dataCacheFactory)
        {
            this.configurationProvider = configurationProvider;
            this.logger = logger;
            this.settingCacheFactory = settingCacheFactory;
            this.dataCacheFactory = dataCacheFactory;
            if (Logging.Log.Logger == null)
            {
                Logging.Log.Logger = logger;
            }
        }

        public event NewSample SampleReceived;

        public event NewMessage MessageReceived;

        public event Action<IInstrumentPoint> InstrumentPointReplaced;

        public string NodeName
        {
            get
            {
                if (nodeName == null)
                {
                    WithSettingCache(cache => { nodeName = cache.SelectDataCollector()?.Name; });
                }
                return nodeName ?? Environment.MachineName;
            }
        }

        public IEnumerable<IConnectionPoint> Connections
        {
            get { lock (controllerLock) { return connections.ToArray(); } }
        }

        public IEnumerable<IInstrumentPoint> Instruments
        {
            get { lock (controllerLock) { return connections.SelectMany(c => c.Instruments).ToArray(); } }
        }

        /// <summary>
        /// Rebuilds the connections and instruments kept in the setting cache and starts the
        /// instruments.
        /// </summary>
        public void InitializeInstruments()
        {
            var saved = new List<Tuple<object, ConnectionTypes, List<KeyValuePair<string, string>>, List<object>>>();
            WithSettingCache(cache =>
            {
                foreach (dynamic connection in cache.SelectConnections(null, null, null))
                {
                    ConnectionTypes type;
                    if (!Enum.TryParse((string)connection.ConnectionType.Name, out type))
                    {
                        continue;
                    }
                    var instruments = new List<object>();
                    foreach (dynamic instrument in cache.SelectInstruments(null, (Guid?)connection.Id, null, null, null, null))
                    {
                        instruments.Add(instrument);
                    }
                    saved.Add(Tuple.Create((object)connection, type, PairsOf(connection.ConnectionSetting?.Settings), instruments));
                }
            });

            foreach (var item in saved)
            {
                dynamic cacheConnection = item.Item1;
                ConnectionPoint connectionPoint = OpenConnection((Guid)cacheConnection.Id, (string)cacheConnection.Name, item.Item2, item.Item3, item.Item1);
                if (connectionPoint == null)
                {
                    continue;
                }
                foreach (dynamic instrument in item.Item4)
                {
                    List<KeyValuePair<string, string>> settings = PairsOf(instrument.InstrumentSetting?.Settings);
                    string location = settings.LastOrDefault(s => s.Key == LocationSettingKey).Value;
                    try
                    {
                        IInstrumentPoint point = CreatePoint((Guid)instrument.Id, location, connectionPoint, settings, instrument);
                        point?.Start();
                    }
                    catch (Exception ex)
                    {
                        logger?.Log(string.Format("Error: Restoring the instrument at location {0} failed.\r\n{1}", location, ex), LogType.Error);
                    }
                }
            }
        }

        public IConnectionPoint AddConnection(string name, ConnectionTypes type, IEnumerable<KeyValuePair<string, string>> settings)
        {
            var list = (settings ?? Enumerable.Empty<KeyValuePair<string, string>>()).ToList();
            object cacheConnection = null;
            WithSettingCache(cache =>
            {
                var collector = cache.SelectDataCollector() ?? cache.CreateDataCollector(Environment.MachineName);
                cacheConnection = cache.CreateConnection(name, cache.CreateConnectionType(type.ToString()), collector, list);
            });
            Guid id = cacheConnection == null ? Guid.NewGuid() : (Guid)((dynamic)cacheConnection).Id;
            return OpenConnection(id, name, type, list, cacheConnection);
        }

        public IConnectionPoint FindConnection(Guid connectionId)
        {
            return Connections.FirstOrDefault(c => c.Id == connectionId);
        }

        /// <summary>
        /// Applies changed connection settings; the instruments stay on the connection point.
        /// </summary>
        public IConnectionPoint UpdateConnection(IConnectionPoint connectionPoint, IEnumerable<KeyValuePair<string, string>> settings)
        {
            var point = connectionPoint as ConnectionPoint;
            if (point == null)
            {
                return null;
            }
            var merged = point.Connection.ConnectionStructure.Settings.ToList();
            foreach (var setting in settings ?? Enumerable.Empty<KeyValuePair<string, string>>())
            {
                merged.RemoveAll(s => string.Equals(s.Key, setting.Key, StringComparison.OrdinalIgnoreCase));
                merged.Add(setting);
            }

            ICommunicationConnection connection = CreateConnection(point.Connection.ConnectionStructure.ConnectionType);
            if (connection == null || !Load(connection, point.Id, point.Connection.ConnectionStructure.Name, point.Connection.ConnectionStructure.ConnectionType, merged))
            {
                return null;
            }
            WithSettingCache(cache => { point.CacheConnection = cache.UpdateConnection(point.Id, point.Connection.ConnectionStructure.Name, merged); });

            ICommunicationConnection old = point.Connection;
            foreach (var structure in old.Instruments)
            {
                connection.Instruments.Add(structure);
            }
            point.Connection = connection;
            old.Dispose();
            return point;
        }

        public bool RemoveConnection(IConnectionPoint connectionPoint)
        {
            var point = connectionPoint as ConnectionPoint;
            if (point == null)
            {
                return false;
            }
            foreach (IInstrumentPoint instrument in point.Instruments)
            {
                RemoveInstrument(instrument);
            }
            lock (controllerLock)
            {
                connections.Remove(point);
            }
            point.Connection.Dispose();
            if (point.CacheConnection != null)
            {
                WithSettingCache(cache => { cache.DeleteConnection(point.CacheConnection); });
            }
            return true;
        }

        /// <summary>
        /// Adds an instrument at a free location on the connection. The "DataCollector
        /// InstrumentPoint" setting names its kind (IcpDas7017Point, IcpDas7045Point, ApexZPoint).
        /// </summary>
        public IInstrumentPoint AddInstrument(string location, IConnectionPoint connectionPoint, IEnumerable<KeyValuePair<string, string>> settings)
        {
            var point = connectionPoint as ConnectionPoint;
            if (point == null)
            {
                throw new ArgumentException("The connection is not one of this controller's.", nameof(connectionPoint));
            }
            int locationNumber;
            if (!int.TryParse(location, out locationNumber) || FindInstruments(locationNumber).Any())
            {
                throw new InvalidLocationException(string.Format("The location \"{0}\" is not a number or is in use.", location));
            }

            var list = (settings ?? Enumerable.Empty<KeyValuePair<string, string>>()).ToList();
            object cacheInstrument = null;
            WithSettingCache(cache => { cacheInstrument = cache.CreateInstrument(location, AttachedConnection(cache, point), list); });
            Guid id = cacheInstrument == null ? Guid.NewGuid() : (Guid)((dynamic)cacheInstrument).Id;
            return CreatePoint(id, location, point, list, cacheInstrument);
        }

        public bool RemoveInstrument(IInstrumentPoint instrumentPoint)
        {
            if (instrumentPoint == null)
            {
                return false;
            }
            var point = Connections.OfType<ConnectionPoint>().FirstOrDefault(c => c.Instruments.Contains(instrumentPoint));
            if (point == null || !point.Remove(instrumentPoint))
            {
                return false;
            }
            instrumentPoint.OnNewSample -= RaiseSample;
            instrumentPoint.OnNewMessage -= RaiseMessage;
            instrumentPoint.Dispose();

            object cacheInstrument;
            lock (controllerLock)
            {
                cachedInstruments.TryGetValue(instrumentPoint.Id, out cacheInstrument);
                cachedInstruments.Remove(instrumentPoint.Id);
            }
            if (cacheInstrument != null)
            {
                WithSettingCache(cache => { cache.DeleteInstrument(cacheInstrument); });
            }
            return true;
        }

        public IEnumerable<IInstrumentPoint> GetInstruments(Guid? instrumentId, Guid? connectionId, string serialNumber, int? location, string modelName, string productName)
        {
            return Instruments.Where(i =>
                (instrumentId == null || i.Id == instrumentId)
                && (connectionId == null || i.Structure.ConnectionId == connectionId)
                && (string.IsNullOrEmpty(serialNumber) || i.Structure.Settings.SerialNumber == serialNumber)
                && (location == null || i.Structure.Settings.Location == location)
                && (string.IsNullOrEmpty(modelName) || i.Structure.Settings.ModelName == modelName)
                && (string.IsNullOrEmpty(productName) || i.Structure.Settings.ProductName == productName)).ToArray();
        }

        public IEnumerable<IInstrumentPoint> FindInstruments(int location)
        {
            return Instruments.Where(i => i.Structure.Settings.Location == location).ToArray();
        }

        public IInstrumentPoint FindInstrument(Guid instrumentId)
        {
            return Instruments.FirstOrDefault(i => i.Id == instrumentId);
        }

        public bool StartInstrument(Guid instrumentId)
        {
            IInstrumentPoint point = ReplaceGenericPoint(FindInstrument(instrumentId));
            return point != null && point.Start();
        }

        /// <summary>
        /// An ApexZ instrument whose driver was not found when it was added keeps a GenericPoint;
        /// once the driver manager finds one, an ApexZPoint with the same id takes its place.
        /// </summary>
        private IInstrumentPoint ReplaceGenericPoint(IInstrumentPoint point)
        {
            var generic = point as GenericPoint;
            var connectionPoint = Connections.OfType<ConnectionPoint>().FirstOrDefault(c => c.Id == point?.Structure.ConnectionId);
            if (generic == null || connectionPoint == null || generic.GetSetting(InstrumentPointSettingKey) != "ApexZPoint")
            {
                return point;
            }
            object cacheInstrument;
            lock (controllerLock)
            {
                cachedInstruments.TryGetValue(point.Id, out cacheInstrument);
            }
            var settings = generic.Settings.ToList();
            object driver = FindDriver(connectionPoint, cacheInstrument, settings);
            if (driver == null)
            {
                return point;
            }
            var replacement = new Instrument.Class.ApexZPoint.ApexZPoint(point.Id, connectionPoint, point.Structure.Settings.Location, settings, driver);
            replacement.Initialize();
            replacement.SaveHandler = Save;
            replacement.OnNewSample += RaiseSample;
            replacement.OnNewMessage += RaiseMessage;
            connectionPoint.Replace(point, replacement);
            point.OnNewSample -= RaiseSample;
            point.OnNewMessage -= RaiseMessage;
            point.Dispose();
            InstrumentPointReplaced?.Invoke(replacement);
            return replacement;
        }

        public bool StopInstrument(Guid instrumentId)
        {
            IInstrumentPoint point = FindInstrument(instrumentId);
            return point != null && point.Stop();
        }

        /// <summary>
        /// Renames the data collector; returns the name now in force.
        /// </summary>
        public string UpdateDataCollectorName(string name)
        {
            bool saved = settingCacheFactory == null;
            WithSettingCache(cache => { cache.CreateDataCollector(name); saved = true; });
            if (saved)
            {
                nodeName = name;
            }
            return NodeName;
        }

        public void Dispose()
        {
            foreach (ConnectionPoint point in Connections.OfType<ConnectionPoint>())
            {
                foreach (IInstrumentPoint instrument in point.Instruments)
                {
                    instrument.Dispose();
                }
                point.Connection.Dispose();
            }
            lock (controllerLock)
            {
                connections.Clear();
                cachedInstruments.Clear();
            }
        }

        private ConnectionPoint OpenConnection(Guid id, string name, ConnectionTypes type, List<KeyValuePair<string, string>> settings, object cacheConnection)
        {
            ICommunicationConnection connection = CreateConnection(type);
            if (connection == null || !Load(connection, id, name, type, settings))
            {
                logger?.Log(string.Format("Error: The connection \"{0}\" of type {1} could not be set up.", name, type), LogType.Error);
                connection?.Dispose();
                return null;
            }
            var point = new ConnectionPoint(connection, cacheConnection);
            lock (controllerLock)
            {
                connections.Add(point);
            }
            return point;
        }

        private static bool Load(ICommunicationConnection connection, Guid id, string name, ConnectionTypes type, List<KeyValuePair<string, string>> settings)
        {
            var withIdentity = settings.Where(s => s.Key != "Id" && s.Key != "Name").ToList();
            withIdentity.Add(new KeyValuePair<string, string>("Id", id.ToString()));
            withIdentity.Add(new KeyValuePair<string, string>("Name", name));
            if (!connection.LoadConnection(type, withIdentity))
            {
                return false;
            }
            connection.ConnectionStructure.Id = id;
            connection.ConnectionStructure.Name = name;
            connection.ConnectionStructure.Settings = settings;
            return true;
        }

        private static ICommunicationConnection CreateConnection(ConnectionTypes type)
        {
            switch (type)
            {
                case ConnectionTypes.DCON_TCP:
                case ConnectionTypes.DCON_SERIAL:
                    return new DconConnection();
                case ConnectionTypes.SOCKET_TCP:
                    Type socket = Type.GetType(WebSocketConnectionType, false);
                    return socket == null ? null : (ICommunicationConnection)Activator.CreateInstance(socket);
                default:
                    return null;
            }
        }

        private IInstrumentPoint CreatePoint(Guid id, string location, ConnectionPoint connectionPoint, List<KeyValuePair<string, string>> settings, object cacheInstrument)
        {
            int locationNumber;
            int.TryParse(location, out locationNumber);
            string kind = settings.LastOrDefault(s => s.Key == InstrumentPointSettingKey).Value;

            InstrumentPoint point;
            switch (kind)
            {
                case "IcpDas7017Point":
                    point = new IcpDas7017Point(id, connectionPoint, locationNumber, settings);
                    break;
                case "IcpDas7045Point":
                    point = new IcpDas7045Point(id, connectionPoint, locationNumber, settings);
                    break;
                case "ApexZPoint":
                    object driver = FindDriver(connectionPoint, cacheInstrument, settings);
                    point = driver == null
                        ? (InstrumentPoint)new GenericPoint(id, connectionPoint, locationNumber, settings)
                        : new Instrument.Class.ApexZPoint.ApexZPoint(id, connectionPoint, locationNumber, settings, driver);
                    break;
                default:
                    point = new GenericPoint(id, connectionPoint, locationNumber, settings);
                    break;
            }

            try
            {
                point.Initialize();
            }
            catch (Exception ex)
            {
                logger?.Log(string.Format("Warning: The instrument at location {0} did not answer.\r\n{1}", location, ex.Message), LogType.Warning);
            }

            point.SaveHandler = Save;
            point.OnNewSample += RaiseSample;
            point.OnNewMessage += RaiseMessage;
            connectionPoint.Add(point);
            lock (controllerLock)
            {
                if (cacheInstrument != null)
                {
                    cachedInstruments[id] = cacheInstrument;
                }
            }
            return point;
        }

        /// <summary>
        /// Asks 017's DriverManager for the best driver for the instrument on the connection.
        /// </summary>
        private object FindDriver(ConnectionPoint connectionPoint, object cacheInstrument, List<KeyValuePair<string, string>> settings)
        {
            try
            {
                if (driverManager == null)
                {
                    Type type = Type.GetType(DriverManagerType, false);
                    if (type == null)
                    {
                        logger?.Log("Error: The driver manager (LORLEDOR.Instrument.Driver) is not beside the program.", LogType.Error);
                        return null;
                    }
                    driverManager = Activator.CreateInstance(type, configurationProvider);
                }
                int address;
                int.TryParse(settings.LastOrDefault(s => s.Key == InstrumentPoint.SlaveAddressSettingKey).Value, out address);
                return ((dynamic)driverManager).FindCompatibleDriver(connectionPoint.Connection, cacheInstrument as IInstrument, address);
            }
            catch (Exception ex)
            {
                logger?.Log(string.Format("Error: Finding a driver failed.\r\n{0}", ex), LogType.Error);
                return null;
            }
        }

        private bool Save(IInstrumentPoint point)
        {
            object cacheInstrument;
            lock (controllerLock)
            {
                cachedInstruments.TryGetValue(point.Id, out cacheInstrument);
            }
            if (settingCacheFactory == null)
            {
                return true;
            }
            if (cacheInstrument == null)
            {
                return false;
            }
            bool saved = false;
            var connectionPoint = Connections.FirstOrDefault(c => c.Id == point.Structure.ConnectionId);
            WithSettingCache(cache =>
            {
                object updated = cache.UpdateInstrument(point.Id, point.Structure.Settings.Location.ToString(), AttachedConnection(cache, connectionPoint), point.Settings.ToList());
                lock (controllerLock)
                {
                    cachedInstruments[point.Id] = updated;
                }
                saved = true;
            });
            return saved;
        }

        /// <summary>
        /// The cache's own copy of the connection: the entity kept on the connection point was
        /// loaded by an earlier, closed cache and must not be saved through another.
        /// </summary>
        private static dynamic AttachedConnection(dynamic cache, IConnectionPoint connectionPoint)
        {
            if (connectionPoint?.CacheConnection == null)
            {
                return null;
            }
            foreach (object connection in cache.SelectConnections((Guid?)connectionPoint.Id, null, null))
            {
                return connection;
            }
            return null;
        }

        private void RaiseSample(IDeviceRecord record)
        {
            SampleReceived?.Invoke(record);
        }

        private void RaiseMessage(IServiceMessage message)
        {
            MessageReceived?.Invoke(message);
        }

        /// <summary>
        /// Runs work on a new setting cache and commits it; failures are logged.
        /// </summary>
        private void WithSettingCache(Action<dynamic> work)
        {
            if (settingCacheFactory == null)
            {
                return;
            }
            dynamic cache = null;
            try
            {
                cache = ((dynamic)settingCacheFactory).CreateSettingCache();
                work(cache);
                cache.Commit();
            }
            catch (Exception ex)
            {
                logger?.Log(string.Format("Error: The setting cache failed.\r\n{0}", ex), LogType.Error);
                try { cache?.RollBack(); } catch (Exception) { }
            }
            finally
            {
                try { ((IDisposable)cache)?.Dispose(); } catch (Exception) { }
            }
        }

        private static List<KeyValuePair<string, string>> PairsOf(dynamic settings)
        {
            var list = new List<KeyValuePair<string, string>>();
            if (settings == null)
            {
                return list;
            }
            foreach (dynamic setting in settings)
            {
                list.Add(new KeyValuePair<string, string>((string)setting.Name.Value, (string)setting.Value.Value));
            }
            return list;
        }
    }
}
