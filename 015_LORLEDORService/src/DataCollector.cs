#region Imports
using LORLEDOR.Cache.Instrument.Data;
using LORLEDOR.Cache.Instrument.Setting;
using LORLEDOR.Communication;
using LORLEDOR.Core;
using LORLEDOR.DataStructures;
using LORLEDOR.Instrument.Class;
using LORLEDOR.Instruments;
using Newtonsoft.Json;
using System;
using System.Collections.Generic;
using System.Linq;
using System.Threading;
using System.Threading.Tasks;
#endregion

namespace LORLEDOR.Service
{
    /// <summary>
    /// Used for adding and managing connections and instruments.
    /// </summary>
    public class DataCollector : IDataCollector, IDisposable
    {
        #region Fields

        /// <summary>
        /// Max number of records to write into each batch.
        /// </summary>
        private const int MaxBatchSize = 1000;

        /// <summary>
        /// Used for processing the data cache.
        /// </summary>
        protected ICacheController cacheController;

        /// <summary>
        /// Used to get settings and connection strings from the configuration.
        /// </summary>
        protected IConfigurationProvider configurationProvider;

        /// <summary>
        /// Used to write log messages.
        /// </summary>
        protected readonly ILogger logger;

        /// <summary>
        /// Used for stopping queue processing when Stop is called.
        /// </summary>
        protected readonly CancellationTokenSource cancellationToken = new CancellationTokenSource();

        /// <summary>
        /// Used for processing the data cache.
        /// </summary>
        protected IDataCacheFactory dataFactory;

        /// <summary>
        /// Used for managing connections and instruments.
        /// </summary>
        protected InstrumentController instrumentController;

        /// <summary>
        /// Used to lock Stop().
        /// </summary>
        protected readonly object stopLock = new object();

        /// <summary>
        /// Queue used to store records before batching.
        /// </summary>
        protected volatile ThreadSafeQueue<IDeviceRecord> sampleQueue;

        /// <summary>
        /// Task for queue processing.
        /// </summary>
        protected Task sampleWorker;

        /// <summary>
        /// Used for processing the setting cache.
        /// </summary>
        protected ISettingCacheFactory settingFactory;

        #endregion Fields

        #region Constructors

        /// <summary>
        /// Create a new Data Collector instance.
        /// </summary>
        /// <param name="configurationProvider">Used to get settings and connection strings from the configuration.</param>
        /// <param name="logger">Used to write log messages.</param>
        public DataCollector(IConfigurationProvider configurationProvider, ILogger logger)
        {
            // The queue is created before any handler or worker can reach it: PublishData pushes
            // onto it and the worker started at the end of the constructor pops from it.
            sampleQueue = new ThreadSafeQueue<IDeviceRecord>();

            // The logger is used by every failure path in this class; the configuration provider
            // also feeds the session factories and controllers built below.
            this.logger = logger;
            this.configurationProvider = configurationProvider;

            // Each cache factory must be initialized with a database session factory before the
            // InstrumentController below receives it; the data factory and the setting factory
            // each get their own session factory, both built from the same configuration provider.
            dataFactory = new DataCacheFactory();
            ((DataCacheFactory)dataFactory).Initialize(new LORLEDOR.Cache.Instrument.Data.DatabaseSessionFactory(this.configurationProvider).BuildSessionFactory(true));

            settingFactory = new SettingCacheFactory();
            ((SettingCacheFactory)settingFactory).Initialize(new LORLEDOR.Cache.Instrument.Setting.DatabaseSessionFactory(this.configurationProvider).BuildSessionFactory(true));

            // The controller receives the configuration, the logger and both initialized
            // factories; every connection and instrument operation in this class goes through it.
            instrumentController = new InstrumentController(this.configurationProvider, logger, settingFactory, dataFactory);

            // Instrument initialization runs on a thread-pool task, so the constructor returns
            // without waiting for it, and calls made soon after construction run alongside it.
            Task.Factory.StartNew(() =>
            {
                instrumentController.InitializeInstruments();
            });

            // The cache controller reads and writes stored records; PublishData, the record
            // queries and the sample worker all use it, so it is created before the worker starts.
            cacheController = new CacheController(this.configurationProvider);

            // Controller samples and messages are routed through this class's own handlers, which
            // add the cache handling for samples and re-raise both through this class's events.
            instrumentController.SampleReceived += this.PublishData;
            instrumentController.MessageReceived += this.PublishMessage;

            // Started last so the queue, cache controller and lock it uses are already in place;
            // it keeps running until Dispose cancels the token and the queue is empty.
            InitializeSampleWorker();
        }

        #endregion Constructors

        #region Events

        /// <summary>
        /// Event that is triggered when a new Data Collector message is received.
        /// </summary>
        public event NewMessage MessageReceived;

        /// <summary>
        /// Event that is triggered when a new sample is received.
        /// </summary>
        public event NewSample SampleReceived;

        #endregion Events

        #region Properties

        /// <summary>
        /// The name of this Data Collector.
        /// </summary>
        public string NodeName
        {
            get
            {
                // Not stored here; each read goes to the controller.
                return instrumentController.NodeName;
            }
        }

        #endregion Properties

        #region Methods

        /// <summary>
        /// Add a connection using a name, connection type, and collection of settings.
        /// </summary>
        /// <param name="name">The name of the new connection.</param>
        /// <param name="type">The type of the new connection.</param>
        /// <param name="settings">Collection of settings for the new connection.</param>
        public IServiceMessage AddConnection(string name, ConnectionTypes type, IEnumerable<KeyValuePair<string, string>> settings)
        {
            // Every path returns a reply typed ConnectionAdded: success only when the controller
            // returns a connection point, and otherwise a placeholder structure carrying the
            // requested name and type, so the reply can still be matched to the request.
            IConnectionPoint connectionPoint = null;
            IConnectionStructure connectionStructure;
            string message = null;
            // Replies use ConnectionAdded rather than the AddConnection type of the request that
            // ProcessRequest dispatches here, so replies can be told apart from requests.
            string messageType = MessageType.ConnectionAdded.ToString();
            bool success = false;

            try
            {
                // VeriWell is treated as a USB connection, so a VeriWell request is added, and
                // reported back in the placeholder, as USB.
                type = (type == ConnectionTypes.VeriWell ? ConnectionTypes.USB : type);

                connectionPoint = instrumentController.AddConnection(name, type, settings);

                // A null return is a refusal rather than an error: nothing is logged and success
                // stays false.
                if (connectionPoint == null)
                {
                    connectionStructure = new ConnectionStructure { Id = new Guid(), Name = name, ConnectionType = type };
                }
                else
                {
                    // On success the reply carries the live connection's own structure, not one
                    // built from the request.
                    connectionStructure = connectionPoint.Connection.ConnectionStructure;
                    success = true;
                }

                message = string.Format("Adding the connection \"{0}\" was {1}.", name, success ? "Successful." : "Unsuccessful.");
            }
            catch (Exception ex)
            {
                // On an exception the placeholder uses the type after the VeriWell mapping if that
                // step had run, and the message embeds the full exception text, which is also
                // logged as an error.
                connectionStructure = new ConnectionStructure { Id = new Guid(), Name = name, ConnectionType = type };

                message = string.Format("Error: There was a problem adding the connection \"{0}\":\r\n{1}", name, ex);

                logger.Log(message, LogType.Error);
            }

            return new ServiceMessage { Type = messageType, Success = success, Data = connectionStructure, Message = message };
        }

        /// <summary>
        /// Add an instrument using a location, connection id and collection of settings.
        /// </summary>
        /// <param name="location">The location of the new instrument.</param>
        /// <param name="connectionId">The id if the connection this instrument is associated with.</param>
        /// <param name="settings">Collection of settings from the new instrument.</param>
        public IServiceMessage AddInstrument(string location, Guid connectionId, IEnumerable<KeyValuePair<string, string>> settings)
        {
            // The connection is looked up by id first and the result handed to the controller as
            // is; a missing connection that makes AddInstrument return null or throw ends in the
            // fallback below.
            InstrumentStructure instrument = null;
            string message = null;
            // Replies use InstrumentAdded, while the request reaching this method through
            // ProcessRequest is typed AddInstrument.
            string messageType = MessageType.InstrumentAdded.ToString();
            bool success = false;

            try
            {
                IConnectionPoint connectionPoint = instrumentController.FindConnection(connectionId);
                IInstrumentPoint instrumentPoint = instrumentController.AddInstrument(location, connectionPoint, settings);

                // The structure is cast with as, so a structure of another type counts as a
                // failure just like a null instrument point.
                instrument = ((instrumentPoint == null) ? null : instrumentPoint.Structure as InstrumentStructure);

                success = (instrument != null);

                message = string.Format("Adding the instrument at location \"{0}\" was {1}.", location, success ? "Successful." : "Unsuccessful.");
            }
            catch (Exception ex)
            {
                message = string.Format("Error: There was a problem adding the instrument at location \"{0}\":\r\n{1}", location, ex);

                logger.Log(message, LogType.Error);
            }

            // Reached after a null result, a failed cast or an exception: the reply then carries a
            // new structure with the requested connection id and the location parsed as an
            // integer. A location that is not an integer, such as "A3", leaves the 0 that TryParse
            // writes on failure.
            if (instrument == null)
            {
                int locationValue = 0;

                int.TryParse(location, out locationValue);

                success = false;
                instrument = new InstrumentStructure();
                instrument.ConnectionId = connectionId;
                ((DeviceSettings)instrument.Settings).Location = locationValue;
            }

            return new ServiceMessage { Type = messageType, Success = success, Data = instrument, Message = message };
        }

        /// <summary>
        /// Get instruments using search filters.
        /// </summary>
        /// <param name="instrumentId">The id of the instrument to get.</param>
        /// <param name="connectionId">The id of the connection to get instruments that use it.</param>
        /// <param name="serialNumber">The serial number of the instrument to get.</param>
        /// <param name="location">The location of the instrument to get.</param>
        /// <param name="modelName">The model name of the instrument to get.</param>
        /// <param name="productName">The product name of the instrument to get.</param>
        public IServiceMessage GetInstruments(Guid? instrumentId = null, Guid? connectionId = null, string serialNumber = null, string location = null, string modelName = null, string productName = null)
        {
            // The list starts empty so that on an exception the reply carries an empty list rather
            // than null, with success false.
            List<InstrumentStructure> instruments = new List<InstrumentStructure>();
            string message = null;
            // Replies are typed InstrumentDiscovery although ProcessRequest dispatches here for
            // GetInstruments requests.
            string messageType = MessageType.InstrumentDiscovery.ToString();
            bool success = false;
            int? instrumentLocation;

            // The location arrives as text; only an integer narrows the search, and null, empty or
            // non-numeric text becomes null so no location filter is passed to the controller.
            if (int.TryParse(location, out int locationNumber))
            {
                instrumentLocation = locationNumber;
            }
            else
            {
                instrumentLocation = null;
            }

            try
            {
                // Each instrument point is reduced to its structure with as, so a structure of
                // another type appears as a null entry in the list rather than being left out.
                instruments = instrumentController.GetInstruments(instrumentId, connectionId, serialNumber, instrumentLocation, modelName, productName).Select(i => i.Structure as InstrumentStructure).ToList();
                success = true;
                // The message echoes the raw location text, which is empty when no location was
                // given, for example: Found 2 instruments at location "".
                message = string.Format("Found {0} instruments at location \"{1}\".", instruments.Count, location);
            }
            catch (Exception ex)
            {
                message = string.Format("Error: There was a problem while looking for instruments at at location \"{0}\":\r\n{1}", location, ex);

                logger.Log(message, LogType.Error);
            }

            return new ServiceMessage { Type = messageType, Success = success, Data = instruments, Message = message };
        }

        /// <summary>
        /// Get this Data Collector instance name if the options are configured.
        /// </summary>
        public IServiceMessage GetNodeName()
        {
            // Data is the node name string itself; it stays null when reading the name throws.
            string message = null;
            string messageType = MessageType.GetNodeName.ToString();
            bool success = false;
            string nodeName = null;

            try
            {
                nodeName = instrumentController.NodeName;
                message = string.Format("This Data Collector is Named \"{0}\".", nodeName);
                success = true;
            }
            catch (Exception ex)
            {
                message = string.Format("Error: InstrumentService Get Node Name Error.\r\n{0}", ex);

                logger.Log(message, LogType.Error);
            }

            return new ServiceMessage { Type = messageType, Success = success, Data = nodeName, Message = message };
        }

        /// <summary>
        /// Release all resources used by this Data Collector.
        /// </summary>
        public void Dispose()
        {
            // The sample worker holds stopLock while it pops and writes a batch, so taking it here
            // makes controller disposal wait for a batch in progress and keeps a new batch from
            // starting until the controller is disposed.
            lock (stopLock)
            {
                instrumentController.Dispose();
            }

            try
            {
                Task[] tasks = { sampleWorker };

                // Cancelling does not stop the worker at once: its loop keeps running while the
                // queue still holds records, so samples already queued are written before it ends.
                cancellationToken.Cancel();

                // Waits at most 30000 ms; if the worker is still draining after that, WaitAll
                // returns false without throwing and disposal continues. When the worker ends
                // through its own ThrowIfCancellationRequested, the task is cancelled and WaitAll
                // throws an AggregateException, handled below.
                Task.WaitAll(tasks, 30000);
            }
            catch (AggregateException aggregate)
            {
                aggregate.Flatten();

                // A cancellation is the expected way for the worker to end, so it is logged only
                // at Debug level; any other inner exception is logged as an error.
                foreach (Exception exception in aggregate.InnerExceptions)
                {
                    if (exception is OperationCanceledException)
                    {
                        logger.Log(string.Format("Error: InstrumentService Task was cancelled.\r\n{0}", exception), LogType.Debug);
                    }
                    else
                    {
                        logger.Log(string.Format("Error: InstrumentService Stop Task Error.\r\n{0}", exception), LogType.Error);
                    }
                }
            }
            catch (Exception ex)
            {
                // Any other failure while cancelling or waiting is logged and does not keep the
                // cache controller from being disposed.
                logger.Log(string.Format("Error: InstrumentService Dispose Error.\r\n{0}", ex), LogType.Error);
            }

            // Disposed after the wait so a draining worker can still write its last batches to the
            // cache.
            cacheController.Dispose();

            // After these are cleared, operations called on this instance fail on a null
            // reference; most public methods catch that and return it as a failed reply.
            instrumentController = null;
            cacheController = null;
        }

        /// <summary>
        /// Get and return a collection of all the existing connections on this Data Collector.
        /// </summary>
        /// <param name="type">Type of connection to get.</param>
        public IServiceMessage GetConnections(ConnectionTypes? type)
        {
            // On success Data is an array of structures; on an exception it is an empty sequence,
            // never null.
            IEnumerable<IConnectionStructure> connections;
            string message = null;
            string messageType = MessageType.GetConnections.ToString();
            bool success = false;

            try
            {
                IEnumerable<IConnectionPoint> connectionPoints = instrumentController.Connections;

                // The filter compares the cached connection type's name with the enum member's
                // name using ordinary string equality, so the two must match exactly, case
                // included.
                if (type.HasValue)
                {
                    connectionPoints = connectionPoints.Where(c => c.CacheConnection.ConnectionType.Name == type.ToString());
                }

                List<IConnectionStructure> list = new List<IConnectionStructure>();

                foreach (IConnectionPoint connectionPoint in connectionPoints)
                {
                    // Each structure's Settings list is rebuilt on every call from the settings
                    // stored with the cached connection.
                    var item = (ConnectionStructure)connectionPoint.Connection.ConnectionStructure;

                    item.Settings = new List<KeyValuePair<string, string>>();

                    foreach (var setting in connectionPoint.CacheConnection.ConnectionSetting.Settings)
                    {
                        // Each cached setting becomes a plain string pair of its name and value,
                        // in the order the cache returns them.
                        item.Settings.Add(new KeyValuePair<string, string>(setting.Name.Value, setting.Value.Value));
                    }

                    list.Add(item);
                }

                connections = list.ToArray();

                success = true;
                // The type is formatted from the nullable value, which prints as empty text when
                // no filter was given, for example: Found 3 connections of type "".
                message = string.Format("Found {0} connections of type \"{1}\".", connections.Count(), type);
            }
            catch (Exception ex)
            {
                connections = Enumerable.Empty<IConnectionStructure>();
                message = string.Format("Error: DataCollector Get Connections Error.\r\n{0}", ex);

                logger.Log(message, LogType.Error);
            }

            return new ServiceMessage { Type = messageType, Success = success, Data = connections, Message = message };
        }

        /// <summary>
        /// Get and return a count of records the match the filters.
        /// </summary>
        /// <param name="filters">Filters to constrain records.</param>
        public IServiceMessage GetRecordCount(IList<KeyValuePair<string, string>> filters)
        {
            // Filter keys are matched ignoring case and the first match wins; a missing key gives
            // a null value, which every TryParse below treats as absent.
            var startDate = filters.FirstOrDefault(f => f.Key.Equals("StartDate", StringComparison.InvariantCultureIgnoreCase)).Value;
            var endDate = filters.FirstOrDefault(f => f.Key.Equals("EndDate", StringComparison.InvariantCultureIgnoreCase)).Value;
            var instrument = filters.FirstOrDefault(f => f.Key.Equals("Location", StringComparison.InvariantCultureIgnoreCase)).Value;

            string message = null;
            string messageType = MessageType.RecordCount.ToString();
            bool success = false;

            // The Location filter is parsed as the instrument id passed to the cache; without a
            // numeric Location the method returns success false with a warning and neither queries
            // the cache nor logs.
            if (!int.TryParse(instrument, out int instrumentId))
            {
                message = "Warning: Location is required to get the historic records count.";
            }
            else
            {
                try
                {
                    // A date that fails to parse becomes null, leaving that end of the range open;
                    // an unparseable StartDate such as "tomorrow" with no EndDate passes two
                    // nulls.
                    var count = cacheController.GetRecordsCount(instrumentId,
                                                                DateTime.TryParse(startDate, out DateTime startDateTime) ? (DateTime?)startDateTime : null,
                                                                DateTime.TryParse(endDate, out DateTime endDateTime) ? (DateTime?)endDateTime : null);

                    // The count is appended to the caller's own list under Count and that same
                    // list is returned as Data, so the reply carries the original filters plus the
                    // count; calling twice with one list appends a second Count pair.
                    filters.Add(new KeyValuePair<string, string>("Count", count.ToString()));

                    success = true;
                    message = string.Format("There are {0} records matching those filters.", count);
                }
                catch (Exception ex)
                {
                    message = string.Format("Error: DataCollector GetRecordCount Error.\r\n{0}", ex);
                    logger.Log(message, LogType.Error);
                }
            }

            return new ServiceMessage { Type = messageType, Success = success, Data = filters, Message = message };
        }

        /// <summary>
        /// Get and return the records that match the filters.
        /// </summary>
        /// <param name="filters">Filters to constrain records.</param>
        public IServiceMessage GetRecords(IList<KeyValuePair<string, string>> filters)
        {
            // The keys are read as in GetRecordCount; only Location is required, and the order and
            // paging keys are optional.
            var startDate = filters.FirstOrDefault(f => f.Key.Equals("StartDate", StringComparison.InvariantCultureIgnoreCase)).Value;
            var endDate = filters.FirstOrDefault(f => f.Key.Equals("EndDate", StringComparison.InvariantCultureIgnoreCase)).Value;
            var instrument = filters.FirstOrDefault(f => f.Key.Equals("Location", StringComparison.InvariantCultureIgnoreCase)).Value;
            var descendingOrder = filters.FirstOrDefault(f => f.Key.Equals("DescendingOrder", StringComparison.InvariantCultureIgnoreCase)).Value;
            var page = filters.FirstOrDefault(f => f.Key.Equals("Page", StringComparison.InvariantCultureIgnoreCase)).Value;
            var pageSize = filters.FirstOrDefault(f => f.Key.Equals("PageSize", StringComparison.InvariantCultureIgnoreCase)).Value;

            string message = null;
            string messageType = MessageType.Records.ToString();
            bool success = false;

            // As in GetRecordCount, a missing or non-numeric Location ends the call with a warning
            // and no cache query.
            if (!int.TryParse(instrument, out int instrumentId))
            {
                message = "Warning: Location is required to get historic records.";
            }
            else
            {
                try
                {
                    // Each value falls back to its own default when it does not parse: ascending
                    // order, page 1 and 100 records per page. For example, Location=4, Page=3 and
                    // no PageSize ask the cache for instrument 4, page 3 at 100 per page, with
                    // both ends of the date range open.
                    var records = cacheController.GetRecords(instrumentId,
                                                             DateTime.TryParse(startDate, out DateTime startDateTime) ? (DateTime?)startDateTime : null,
                                                             DateTime.TryParse(endDate, out DateTime endDateTime) ? (DateTime?)endDateTime : null,
                                                             bool.TryParse(descendingOrder, out bool order) ? order : false,
                                                             int.TryParse(page, out int pageValue) ? pageValue : 1,
                                                             int.TryParse(pageSize, out int pageSizeValue) ? pageSizeValue : 100).ToArray();

                    // Records are materialized with ToArray, then added to the caller's list as
                    // one JSON string under Records; that changed list is returned as Data.
                    filters.Add(new KeyValuePair<string, string>("Records", JsonConvert.SerializeObject(records)));

                    success = true;
                    message = string.Format("Retrieved {0} records.", records.Count());
                }
                catch (Exception ex)
                {
                    message = string.Format("Error: DataCollector GetRecords Error.\r\n{0}", ex);
                    logger.Log(message, LogType.Error);
                }
            }

            return new ServiceMessage { Type = messageType, Success = success, Data = filters, Message = message };
        }

        /// <summary>
        /// Route messages between network nodes for discovery or other inter-node commands.
        /// </summary>
        /// <param name="message">Message to be routed to other node(s).</param>
        public void ProcessRequest(IServiceMessage message)
        {
            // Operations that address instruments by location return several replies and fill
            // messages; all others replace message with a single reply. Which of the two is
            // non-null decides how the result is published at the end.
            IEnumerable<IServiceMessage> messages = null;

            // Routing fields are captured before dispatch because message is reassigned to the
            // reply, and every reply must carry the request's origin, sender, recipient and id.
            string origin = message.Origin;
            string from = message.From;
            string to = message.To;
            string id = message.Id;

            try
            {
                // Data must be a List of string pairs; anything else gives null, and every case
                // except GetNodeName then throws when it reads settings, ending in the catch
                // below.
                var settings = message.Data as List<KeyValuePair<string, string>>;

                // Enum.Parse is case-sensitive here; a type name that is not a MessageType member
                // throws into the catch, while a member without a case below, such as
                // ConnectionAdded, reaches default.
                switch ((MessageType)Enum.Parse(typeof(MessageType), message.Type))
                {
                    case MessageType.AddConnection:
                        {
                            // Name is optional, a missing key giving a default pair with a null
                            // value, but ConnectionType is required: First throws when it is
                            // absent, and its value is parsed ignoring case.
                            KeyValuePair<string, string> name = settings.FirstOrDefault(i => i.Key.Equals("Name", StringComparison.InvariantCultureIgnoreCase));
                            KeyValuePair<string, string> type = settings.First(i => i.Key.ToUpperInvariant().Equals("ConnectionType", StringComparison.InvariantCultureIgnoreCase));
                            ConnectionTypes connectionType = (ConnectionTypes)Enum.Parse(typeof(ConnectionTypes), type.Value, true);

                            // Both pairs are taken out of the caller's list so only the
                            // connection's own settings are passed on.
                            settings.Remove(name);
                            settings.Remove(type);

                            message = this.AddConnection(name.Value, connectionType, settings);
                        }
                        break;

                    case MessageType.AddInstrument:
                        {
                            // Location and ConnectionId are both required: First throws if either
                            // is missing and Guid.Parse throws on a malformed id, and the catch
                            // below reports either failure.
                            KeyValuePair<string, string> location = settings.First(i => i.Key.Equals("Location", StringComparison.InvariantCultureIgnoreCase));
                            KeyValuePair<string, string> connectionId = settings.First(i => i.Key.Equals("ConnectionId", StringComparison.InvariantCultureIgnoreCase));
                            Guid connection = Guid.Parse(connectionId.Value);

                            // Removing them leaves only the instrument's own settings for
                            // AddInstrument.
                            settings.Remove(location);
                            settings.Remove(connectionId);

                            message = this.AddInstrument(location.Value, connection, settings);
                        }
                        break;

                    case MessageType.GetConnections:
                        {
                            // An absent or unrecognized ConnectionType becomes null, which lists
                            // connections of every type; this TryParse is case-sensitive, so "usb"
                            // is treated as no filter at all.
                            string connectionType = settings.FirstOrDefault(i => i.Key.Equals("ConnectionType", StringComparison.InvariantCultureIgnoreCase)).Value;
                            ConnectionTypes? type = Enum.TryParse(connectionType, out ConnectionTypes validType) ? (ConnectionTypes?)validType : null;

                            message = this.GetConnections(type);
                        }
                        break;

                    case MessageType.GetInstruments:
                        {
                            // Every filter here is optional; the key Connectionid still matches
                            // ConnectionId because the comparison ignores case.
                            string discoveryId = settings.FirstOrDefault(i => i.Key.Equals("InstrumentId", StringComparison.InvariantCultureIgnoreCase)).Value;
                            string discoveryConnectionId = settings.FirstOrDefault(i => i.Key.Equals("Connectionid", StringComparison.InvariantCultureIgnoreCase)).Value;
                            string serialNumber = settings.FirstOrDefault(i => i.Key.Equals("SerialNumber", StringComparison.InvariantCultureIgnoreCase)).Value;
                            string location = settings.FirstOrDefault(i => i.Key.Equals("Location", StringComparison.InvariantCultureIgnoreCase)).Value;
                            string modelName = settings.FirstOrDefault(i => i.Key.Equals("ModelName", StringComparison.InvariantCultureIgnoreCase)).Value;
                            string productName = settings.FirstOrDefault(i => i.Key.Equals("ProductName", StringComparison.InvariantCultureIgnoreCase)).Value;

                            // Ids that do not parse as GUIDs become null rather than being
                            // rejected, which widens the search instead of failing it.
                            Guid? instrumentId = Guid.TryParse(discoveryId, out Guid discoveryGuid) ? (Guid?)discoveryGuid : null;
                            Guid? connectionId = Guid.TryParse(discoveryConnectionId, out Guid discoveryConnection) ? (Guid?)discoveryConnection : null;

                            message = this.GetInstruments(instrumentId, connectionId, serialNumber, location, modelName, productName);
                        }
                        break;

                    case MessageType.GetNodeName:
                        message = this.GetNodeName();
                        break;

                    // Both record cases pass the whole settings list through, so the reply's Data
                    // is that same list with Count or Records appended.
                    case MessageType.RecordCount:
                        message = this.GetRecordCount(settings);
                        break;

                    case MessageType.Records:
                        message = this.GetRecords(settings);
                        break;

                    case MessageType.InstrumentCommand:
                        {
                            // InstrumentId, Location and Command are all optional here; a missing
                            // key gives a default pair with a null value.
                            KeyValuePair<string, string> instrumentId = settings.FirstOrDefault(p => p.Key.Equals("InstrumentId", StringComparison.InvariantCultureIgnoreCase));
                            KeyValuePair<string, string> instrumentLocation = settings.FirstOrDefault(p => p.Key.Equals("Location", StringComparison.InvariantCultureIgnoreCase));
                            KeyValuePair<string, string> command = settings.FirstOrDefault(p => p.Key.Equals("Command", StringComparison.InvariantCultureIgnoreCase));

                            // The addressing and command keys are taken out so only the command's
                            // own parameters reach the instrument.
                            settings.Remove(instrumentId);
                            settings.Remove(instrumentLocation);
                            settings.Remove(command);

                            // A non-empty InstrumentId wins over Location as the identifier;
                            // ProcessCommand then goes by the identifier's form, trying an integer
                            // location first and a GUID second.
                            var item = new LORLEDOR.DataStructures.Command
                            {
                                Identifier = string.IsNullOrEmpty(instrumentId.Value) ? instrumentLocation.Value : instrumentId.Value,
                                Name = command.Value,
                                Settings = settings,
                            };

                            message = this.ProcessCommand(item);
                        }
                        break;

                    case MessageType.RemoveConnection:
                        {
                            // ConnectionId is required: First throws when it is missing and
                            // Guid.Parse throws on a malformed value.
                            var connectionId = settings.First(i => i.Key.Equals("ConnectionId", StringComparison.InvariantCultureIgnoreCase)).Value;

                            message = this.RemoveConnection(Guid.Parse(connectionId));
                        }
                        break;

                    case MessageType.RemoveInstrument:
                        {
                            var location = settings.FirstOrDefault(i => i.Key.Equals("Location", StringComparison.InvariantCultureIgnoreCase)).Value;
                            var instrumentId = settings.FirstOrDefault(i => i.Key.Equals("InstrumentId", StringComparison.InvariantCultureIgnoreCase)).Value;

                            // A non-empty Location selects the by-location overload, which may act
                            // on several instruments and yields several replies; otherwise
                            // InstrumentId must be a GUID, and a missing one makes Guid.Parse
                            // throw.
                            if (!string.IsNullOrEmpty(location))
                            {
                                // int.Parse throws on text such as "A3", which ends in the catch
                                // with the request itself published back as the failed reply.
                                messages = RemoveInstrument(int.Parse(location));
                            }
                            else
                            {
                                // The by-id overload has no try of its own, so a missing
                                // instrument or a failing command throws into the catch below.
                                message = RemoveInstrument(Guid.Parse(instrumentId));
                            }
                        }
                        break;

                    case MessageType.StartInstrument:
                        {
                            var location = settings.FirstOrDefault(i => i.Key.Equals("Location", StringComparison.InvariantCultureIgnoreCase)).Value;
                            var instrumentId = settings.FirstOrDefault(i => i.Key.Equals("InstrumentId", StringComparison.InvariantCultureIgnoreCase)).Value;

                            if (!string.IsNullOrEmpty(location))
                            {
                                // Location takes priority over InstrumentId here, the same as for
                                // removal and stopping.
                                messages = StartInstrument(int.Parse(location));
                            }
                            else
                            {
                                message = StartInstrument(Guid.Parse(instrumentId));
                            }
                        }
                        break;

                    case MessageType.StartInstrumentCacheDownload:
                        {
                            var location = settings.FirstOrDefault(i => i.Key.Equals("Location", StringComparison.InvariantCultureIgnoreCase)).Value;

                            // This operation exists only by location; without a Location value,
                            // int.Parse receives null and throws, which the catch reports.
                            messages = StartInstrumentCacheDownload(int.Parse(location));
                        }
                        break;

                    case MessageType.StopInstrument:
                        {
                            var location = settings.FirstOrDefault(i => i.Key.Equals("Location", StringComparison.InvariantCultureIgnoreCase)).Value;
                            var instrumentId = settings.FirstOrDefault(i => i.Key.Equals("InstrumentId", StringComparison.InvariantCultureIgnoreCase)).Value;

                            if (!string.IsNullOrEmpty(location))
                            {
                                messages = StopInstrument(int.Parse(location));
                            }
                            else
                            {
                                message = StopInstrument(Guid.Parse(instrumentId));
                            }
                        }
                        break;

                    case MessageType.UpdateConnection:
                        {
                            // ConnectionId is read with FirstOrDefault, but Guid.Parse still
                            // throws when it is missing, so the id is required in practice.
                            var connectionId = settings.FirstOrDefault(i => i.Key.Equals("ConnectionId", StringComparison.InvariantCultureIgnoreCase));
                            var connection = Guid.Parse(connectionId.Value);

                            // Only the id is taken out; every remaining pair is treated as a
                            // connection setting to update.
                            settings.Remove(connectionId);

                            message = UpdateConnection(connection, settings);
                        }
                        break;

                    case MessageType.UpdateInstrument:
                        {
                            // Both addressing keys are taken out before the settings are passed
                            // on, whichever one ends up being used.
                            var location = settings.FirstOrDefault(i => i.Key.Equals("Location", StringComparison.InvariantCultureIgnoreCase));
                            var instrumentId = settings.FirstOrDefault(i => i.Key.Equals("InstrumentId", StringComparison.InvariantCultureIgnoreCase));

                            settings.Remove(location);
                            settings.Remove(instrumentId);

                            // Unlike removal, start and stop, a non-empty InstrumentId takes
                            // priority here; Location is used only when InstrumentId is empty or
                            // missing, and then must be an integer.
                            if (!string.IsNullOrEmpty(instrumentId.Value))
                            {
                                message = UpdateInstrument(Guid.Parse(instrumentId.Value), settings);
                            }
                            else
                            {
                                messages = UpdateInstrument(int.Parse(location.Value), settings);
                            }
                        }
                        break;

                    case MessageType.UpdateInstrumentClock:
                        {
                            var location = settings.FirstOrDefault(i => i.Key.Equals("Location", StringComparison.InvariantCultureIgnoreCase));
                            var instrumentId = settings.FirstOrDefault(i => i.Key.Equals("InstrumentId", StringComparison.InvariantCultureIgnoreCase));
                            var time = settings.FirstOrDefault(i => i.Key.Equals("Time", StringComparison.InvariantCultureIgnoreCase));

                            // Location takes priority for the clock; Time is optional and a
                            // missing or unparseable value becomes null in either branch, for
                            // example "now" passes null.
                            if (!string.IsNullOrEmpty(location.Value))
                            {
                                var deviceLocation = int.Parse(location.Value);
                                var date = DateTimeOffset.TryParse(time.Value, out DateTimeOffset value) ? (DateTimeOffset?)value : null;

                                messages = UpdateInstrumentClock(deviceLocation, date);
                            }
                            else
                            {
                                var deviceId = Guid.Parse(instrumentId.Value);
                                var date = DateTimeOffset.TryParse(time.Value, out DateTimeOffset value) ? (DateTimeOffset?)value : null;

                                message = UpdateInstrumentClock(deviceId, date);
                            }
                        }
                        break;

                    case MessageType.UpdateNodeName:
                        {
                            // Name is required and read with First; ServiceAddress is optional and
                            // passed first, matching the parameter order of UpdateNodeName.
                            var name = settings.First(i => i.Key.Equals("Name", StringComparison.InvariantCultureIgnoreCase)).Value;
                            var serviceAddress = settings.FirstOrDefault(i => i.Key.Equals("ServiceAddress", StringComparison.InvariantCultureIgnoreCase)).Value;

                            message = UpdateNodeName(serviceAddress, name);
                        }
                        break;

                    default:
                        // The request object is reused as the reply: its Success and Message are
                        // overwritten and it keeps its own Type, so the request is published back
                        // marked as failed.
                        message.Success = false;
                        message.Message = string.Format("Warning: There was a problem processing the \"{0}\" message, message type not recognized.", message.Type);
                        logger.Log(message.Message, LogType.Warning);
                        break;
                }
            }
            catch (Exception ex)
            {
                // Every case assigns its reply as its last step, so when an exception escapes a
                // case, message is still the request; it is marked failed here and published
                // below.
                message.Message = string.Format("Warning: There was a problem processing the \"{0}\" message, check that the parameters were correct. \r\n{1}", message.Type, ex);
                message.Success = false;
                logger.Log(message.Message, LogType.Warning);
            }

            // Multi-reply results each get the request's routing fields and are published as
            // separate messages; otherwise the single reply is stamped the same way and published.
            if (messages != null)
            {
                foreach (var item in messages)
                {
                    item.Origin = origin;
                    item.From = from;
                    item.To = to;
                    item.Id = id;
                }

                PublishMessage(messages);
            }
            else
            {
                message.Origin = origin;
                message.From = from;
                message.To = to;
                message.Id = id;
                PublishMessage(message);
            }
        }

        /// <summary>
        /// Send a process command request to the instrument(s) specified in the command.
        /// </summary>
        /// <param name="command">Command to process.</param>
        public IServiceMessage ProcessCommand(ICommand command)
        {
            // Data in the reply is the command object passed in on every path, whether or not it
            // ran.
            string message = null;
            string messageType = MessageType.InstrumentCommand.ToString();
            bool success = false;

            try
            {
                // A missing command name is rejected before the identifier is looked at.
                if (string.IsNullOrEmpty(command.Name))
                {
                    success = false;
                    message = "Processing the command was unsuccessful, the settings did not include: Command.";
                }
                else if (int.TryParse(command.Identifier, out int locationIdentifier))
                {
                    // When no instrument is at the location, success stays false.
                    IInstrumentPoint[] instruments = instrumentController.Instruments.Where(i => i.Structure.Settings.Location == locationIdentifier).ToArray();

                    if (instruments.Length > 0)
                    {
                        success = true;

                        // success is combined with && across instruments, so the location succeeds
                        // only if every instrument does; because && short-circuits, once one
                        // instrument returns false the instruments after it are not sent the
                        // command.
                        foreach (IInstrumentPoint instrument in instruments)
                        {
                            success = success && instrument.ProcessCommand(command.Name, command.Settings);
                        }
                    }

                    message = string.Format("Processing the \"{0}\" Command for Location \"{1}\" was {2}.",
                                                command.Name,
                                                locationIdentifier,
                                                success ? "Successful" : "Unsuccessful");
                }
                else if (Guid.TryParse(command.Identifier, out Guid deviceIdentifier))
                {
                    // Only the first instrument with a matching id is used, and a missing
                    // instrument leaves success false.
                    IInstrumentPoint instrument = instrumentController.Instruments.FirstOrDefault(i => i.Structure.Id.Equals(deviceIdentifier));

                    if (instrument != null)
                    {
                        success = instrument.ProcessCommand(command.Name, command.Settings);
                    }

                    message = string.Format("Processing the \"{0}\" Command for Device Id \"{1}\" was {2}.",
                                                command.Name,
                                                deviceIdentifier,
                                                success ? "Successful" : "Unsuccessful");
                }
                else
                {
                    // Reached for a null or empty identifier, or text that is neither an integer
                    // nor a GUID; nothing is sent to any instrument.
                    success = false;
                    message = string.Format("Could not find a match for the \"{0}\" Command, nothing was processed.", command.Name);
                }
            }
            catch (Exception ex)
            {
                // An exception from any instrument ends processing of the rest and is logged as an
                // error.
                message = string.Format("Error: DataCollector Process Command Error.\r\n{0}", ex);
                logger.Log(message, LogType.Error);
            }

            return new ServiceMessage { Type = messageType, Success = success, Data = command, Message = message };
        }

        /// <summary>
        /// Publish a new normal sample received from an instrument and send it to the cache.
        /// </summary>
        /// <param name="record">The new sample record.</param>
        public void PublishData(IDeviceRecord record)
        {
            // The work runs on a thread-pool task, so this handler returns without waiting for the
            // cache lookup; the try only covers starting that task, not the work inside it.
            try
            {
                Task.Factory.StartNew(() =>
                {
                    bool sampleExists = false;

                    // A record with a timestamp is kept out of the queue when the cache already
                    // holds a record for the same time and location; a record without a timestamp
                    // is not checked and is always queued.
                    if (record.TimeStamp.HasValue)
                    {
                        sampleExists = cacheController.RecordExists(record.TimeStamp.Value.DateTime, record.Location);
                    }

                    if (!sampleExists)
                    {
                        // Pushing is the only hand-off to the batch worker; the record reaches the
                        // cache on a later worker pass.
                        this.sampleQueue.Push(record);

                        // Logged only for queued records, at Info level, with serial number,
                        // record type and location.
                        logger.Log(string.Format("Publishing {1} Data From Instrument: {0} at Location: {2}", record.InstrumentSettings.SerialNumber, record.Type, record.Location), LogType.Info);
                    }

                    // SampleReceived is raised for every record, including ones kept out of the
                    // queue as already cached.
                    if (SampleReceived != null)
                    {
                        SampleReceived(record);
                    }
                });
            }
            catch (Exception ex)
            {
                logger.Log(string.Format("Error: DataCollector Publish Data Error.\r\n{0}", ex), LogType.Error);
            }
        }

        /// <summary>
        /// Publish a new Data Collector message from an instrument.
        /// </summary>
        /// <param name="message">Message to publish.</param>
        public void PublishMessage(IServiceMessage message)
        {
            // The event is raised on a thread-pool task, so handlers run on another thread, after
            // this method has returned; with no handlers only the log line is written.
            try
            {
                Task.Factory.StartNew(() =>
                {
                    logger.Log(string.Format("Publishing Message of Type: {0}", message.Type), LogType.Info);

                    if (MessageReceived != null)
                    {
                        MessageReceived(message);
                    }
                });
            }
            catch (Exception ex)
            {
                logger.Log(string.Format("Error: DataCollector there was a problem publishing {0} message: \r\n{1}", message.Type, ex), LogType.Error);
            }
        }

        /// <summary>
        /// Publish a new Data Collector messages from instruments.
        /// </summary>
        /// <param name="messages">Messages to publish.</param>
        public void PublishMessage(IEnumerable<IServiceMessage> messages)
        {
            // Each message gets its own task, so handlers for one set of replies may run
            // concurrently and in any order.
            try
            {
                foreach (var message in messages)
                {
                    Task.Factory.StartNew(() =>
                    {
                        logger.Log(string.Format("Publishing Message of Type: {0}", message.Type), LogType.Info);

                        if (MessageReceived != null)
                        {
                            MessageReceived(message);
                        }
                    });
                }
            }
            catch (Exception)
            {
                logger.Log("Error: DataCollector there was a problem publishing the messages.", LogType.Error);
            }
        }

        /// <summary>
        /// Remove the connection from inside the Data Collector and from the cache using its id.
        /// </summary>
        /// <param name="connectionId">Id of the connection to remove.</param>
        public IServiceMessage RemoveConnection(Guid connectionId)
        {
            // The structure is captured before removal so the reply still describes the removed
            // connection; when none is found, or it has no connection object, the reply carries a
            // bare structure with only the id.
            bool success = false;
            string message = null;
            string messageType = MessageType.RemoveConnection.ToString();
            IConnectionStructure connectionStructure = null;

            try
            {
                IConnectionPoint connectionPoint = instrumentController.FindConnection(connectionId);

                if (connectionPoint != null)
                {
                    if (connectionPoint.Connection != null)
                    {
                        connectionStructure = connectionPoint.Connection.ConnectionStructure;
                    }

                    // success is the controller's own result; a connection that is not found is
                    // reported as unsuccessful without calling the controller.
                    success = instrumentController.RemoveConnection(connectionPoint);
                }

                message = string.Format("Removing the connection with Id \"{0}\" was {1}.", connectionId.ToString(), success ? "Successful." : "Unsuccessful.");
            }
            catch (Exception ex)
            {
                message = string.Format("Error: There was a problem removing the connection with Id \"{0}\":\r\n{1}", connectionId.ToString(), ex);

                logger.Log(message, LogType.Error);
            }

            if (connectionStructure == null)
            {
                connectionStructure = new ConnectionStructure { Id = connectionId };
            }

            return new ServiceMessage { Type = messageType, Success = success, Data = connectionStructure, Message = message };
        }

        /// <summary>
        /// Remove the instrument(s) inside the Data Collector and from the cache using its location.
        /// </summary>
        /// <param name="location">Location of the instrument(s) to remove.</param>
        public IEnumerable<IServiceMessage> RemoveInstrument(int location)
        {
            // Produces one reply per instrument at the location, or one unsuccessful reply with a
            // placeholder holding the location when none is found. An exception appends one error
            // reply, so replies for instruments already removed stay in the list.
            bool success = false;
            string messageType = MessageType.RemoveInstrument.ToString();
            List<IServiceMessage> messages = new List<IServiceMessage>();

            try
            {
                IEnumerable<IInstrumentPoint> instruments = instrumentController.FindInstruments(location);

                if (instruments.Count() < 1)
                {
                    var item = new InstrumentStructure { Settings = new DeviceSettings { Location = location } };
                    var message = new ServiceMessage { Type = messageType, Success = success, Data = item, Message = string.Format("Removing the instrument at location \"{0}\" was {1}.", location, success ? "Successful." : "Unsuccessful.") };
                    messages.Add(message);
                }
                else
                {
                    // Each instrument is sent the Stop Data Buffer Download command with no
                    // parameters before it is removed; the command's result is not checked, so
                    // removal goes ahead whatever it returns.
                    List<KeyValuePair<string, string>> values = new List<KeyValuePair<string, string>>();
                    var item = new LORLEDOR.DataStructures.Command
                    {
                        Name = "Stop Data Buffer Download",
                        Identifier = location.ToString(),
                        Settings = values,
                    };

                    foreach (var instrument in instruments)
                    {
                        instrument.ProcessCommand(item.Name, item.Settings);

                        // RemoveInstrumentById finds the instrument again by id, removes it and
                        // builds the reply with its own error handling.
                        messages.Add(RemoveInstrumentById(instrument.Id));
                    }
                }
            }
            catch (Exception ex)
            {
                var item = new InstrumentStructure { Settings = new DeviceSettings { Location = location } };
                var message = new ServiceMessage { Type = messageType, Success = success, Data = item, Message = string.Format("Error: There was a problem removing the instrument at location \"{0}\":\r\n{1}", location, ex) };

                logger.Log(message.Message, LogType.Error);

                messages.Add(message);
            }

            return messages;
        }

        /// <summary>
        /// Remove the instrument inside the Data Collector and from the cache using its id.
        /// </summary>
        /// <param name="instrumentId">Id of the instrument to remove.</param>
        public IServiceMessage RemoveInstrument(Guid instrumentId)
        {
            // The same stop command as in the by-location overload is sent first, then removal by
            // id. With no try here, a null from FindInstrument throws on the call made on it,
            // whereas RemoveInstrumentById alone would report an absent instrument as removed.
            List<KeyValuePair<string, string>> values = new List<KeyValuePair<string, string>>();
            var item = new LORLEDOR.DataStructures.Command
            {
                Name = "Stop Data Buffer Download",
                Identifier = instrumentId.ToString(),
                Settings = values,
            };

            instrumentController.FindInstrument(instrumentId).ProcessCommand(item.Name, item.Settings);

            return RemoveInstrumentById(instrumentId);
        }

        /// <summary>
        /// Start the instrument(s) inside the Data Collector using its location.
        /// </summary>
        /// <param name="location">Location of the instrument(s) to start.</param>
        public IEnumerable<IServiceMessage> StartInstrument(int location)
        {
            // Each instrument at the location is started through the controller by its id and gets
            // its own reply holding its structure, so one instrument's failure does not change the
            // others' replies.
            bool success = false;
            string messageType = MessageType.StartInstrument.ToString();
            List<IServiceMessage> messages = new List<IServiceMessage>();

            try
            {
                IEnumerable<IInstrumentPoint> instruments = instrumentController.FindInstruments(location);

                if (instruments.Count() < 1)
                {
                    var item = new InstrumentStructure { Settings = new DeviceSettings { Location = location } };
                    var message = new ServiceMessage { Type = messageType, Success = success, Data = item, Message = string.Format("Starting the instrument at location \"{0}\" was {1}.", location, success ? "Successful." : "Unsuccessful.") };
                    messages.Add(message);
                }
                else
                {
                    foreach (var instrument in instruments)
                    {
                        success = instrumentController.StartInstrument(instrument.Id);

                        var message = new ServiceMessage { Type = messageType, Success = success, Data = instrument.Structure, Message = string.Format("Starting the instrument at location \"{0}\" was {1}.", location, success ? "Successful." : "Unsuccessful.") };
                        messages.Add(message);
                    }
                }
            }
            catch (Exception ex)
            {
                // An exception keeps the replies already built and appends one error reply holding
                // only the location.
                var item = new InstrumentStructure { Settings = new DeviceSettings { Location = location } };
                var message = new ServiceMessage { Type = messageType, Success = success, Data = item, Message = string.Format("Error: There was a problem starting the instrument at location \"{0}\":\r\n{1}", location, ex) };

                logger.Log(message.Message, LogType.Error);

                messages.Add(message);
            }
            return messages;
        }

        /// <summary>
        /// Start the instrument inside the Data Collector using its id.
        /// </summary>
        /// <param name="instrumentId">Id of the instrument to start.</param>
        public IServiceMessage StartInstrument(Guid instrumentId)
        {
            // The start is issued with the id of the found instrument point; a missing instrument
            // gives success false and a reply holding only the requested id.
            bool success = false;
            string message = null;
            string messageType = MessageType.StartInstrument.ToString();
            InstrumentStructure instrument = null;

            try
            {
                IInstrumentPoint instrumentPoint = instrumentController.FindInstrument(instrumentId);

                if (instrumentPoint == null)
                {
                    success = false;
                    instrument = new InstrumentStructure { Id = instrumentId };
                }
                else
                {
                    success = instrumentController.StartInstrument(instrumentPoint.Id);
                    instrument = instrumentPoint.Structure as InstrumentStructure;
                }

                message = string.Format("Starting the instrument with Id \"{0}\" was {1}.", instrumentId, success ? "Successful." : "Unsuccessful.");
            }
            catch (Exception ex)
            {
                message = string.Format("Error: There was a problem starting the instrument with Id \"{0}\":\r\n{1}", instrumentId, ex);
                instrument = new InstrumentStructure { Id = instrumentId };

                logger.Log(message, LogType.Error);
            }

            return new ServiceMessage { Type = messageType, Success = success, Data = instrument, Message = message };
        }

        /// <summary>
        /// Start downloading all the data on the device.
        /// </summary>
        /// <param name="location">Location of the instrument to start downloading.</param>
        public IEnumerable<IServiceMessage> StartInstrumentCacheDownload(int location)
        {
            // Unlike StartInstrument, the download is started on each instrument point directly
            // rather than through the controller; an empty location yields one unsuccessful
            // placeholder reply.
            bool success = false;
            string messageType = MessageType.StartInstrumentCacheDownload.ToString();
            List<ServiceMessage> messages = new List<ServiceMessage>();

            try
            {
                IEnumerable<IInstrumentPoint> instruments = instrumentController.FindInstruments(location);

                if (instruments.Count() < 1)
                {
                    var item = new InstrumentStructure { Settings = new DeviceSettings { Location = location } };
                    var message = new ServiceMessage { Type = messageType, Success = success, Data = item, Message = string.Format("Starting the instrument cache download at location \"{0}\" was {1}.", location, success ? "Successful." : "Unsuccessful.") };
                    messages.Add(message);
                }
                else
                {
                    foreach (var instrument in instruments)
                    {
                        // The result is reported per instrument, so a location with two
                        // instruments yields two replies that may differ.
                        success = instrument.StartFullCacheDownload();

                        var message = new ServiceMessage { Type = messageType, Success = success, Data = instrument.Structure, Message = string.Format("Starting the instrument cache download at location \"{0}\" was {1}.", location, success ? "Successful." : "Unsuccessful.") };
                        messages.Add(message);
                    }
                }
            }
            catch (Exception ex)
            {
                var item = new InstrumentStructure { Settings = new DeviceSettings { Location = location } };
                var message = new ServiceMessage { Type = messageType, Success = success, Data = item, Message = string.Format("Error: There was a problem starting the instrument cache download at location \"{0}\":\r\n{1}", location, ex) };

                logger.Log(message.Message, LogType.Error);

                messages.Add(message);
            }

            return messages;
        }

        /// <summary>
        /// Suspend the instrument(s) inside the Data Collector using its location.
        /// </summary>
        /// <param name="location">Location of the instrument(s) to stop.</param>
        public IEnumerable<IServiceMessage> StopInstrument(int location)
        {
            // Follows the shape of StartInstrument by location, stopping each instrument through
            // the controller and giving each its own reply.
            bool success = false;
            string messageType = MessageType.StopInstrument.ToString();
            List<IServiceMessage> messages = new List<IServiceMessage>();

            try
            {
                IEnumerable<IInstrumentPoint> instruments = instrumentController.FindInstruments(location);

                if (instruments.Count() < 1)
                {
                    var item = new InstrumentStructure { Settings = new DeviceSettings { Location = location } };
                    var message = new ServiceMessage { Type = messageType, Success = success, Data = item, Message = string.Format("Stopping the instrument at location \"{0}\" was {1}.", location, success ? "Successful." : "Unsuccessful.") };
                    messages.Add(message);
                }
                else
                {
                    foreach (var instrument in instruments)
                    {
                        success = instrumentController.StopInstrument(instrument.Id);

                        var message = new ServiceMessage { Type = messageType, Success = success, Data = instrument.Structure, Message = string.Format("Stopping the instrument at location \"{0}\" was {1}.", location, success ? "Successful." : "Unsuccessful.") };
                        messages.Add(message);
                    }
                }
            }
            catch (Exception ex)
            {
                var item = new InstrumentStructure { Settings = new DeviceSettings { Location = location } };
                // The error reply here sets Success to false outright.
                var message = new ServiceMessage { Type = messageType, Success = false, Data = item, Message = string.Format("Error stopping the instrument at location \"{0}\":\r\n{1}", location, ex) };

                logger.Log(message.Message, LogType.Error);

                messages.Add(message);
            }

            return messages;
        }

        /// <summary>
        /// Suspend the instrument inside the Data Collector using its id.
        /// </summary>
        /// <param name="instrumentId">Id of the instrument to suspend.</param>
        public IServiceMessage StopInstrument(Guid instrumentId)
        {
            // Same shape as StartInstrument by id: a missing instrument gives success false and a
            // reply holding only the requested id.
            bool success = false;
            string message = null;
            string messageType = MessageType.StopInstrument.ToString();
            InstrumentStructure instrument = null;
            try
            {
                IInstrumentPoint instrumentPoint = instrumentController.FindInstrument(instrumentId);

                if (instrumentPoint == null)
                {
                    success = false;
                    instrument = new InstrumentStructure { Id = instrumentId };
                }
                else
                {
                    success = instrumentController.StopInstrument(instrumentPoint.Id);
                    instrument = instrumentPoint.Structure as InstrumentStructure;
                }

                message = string.Format("Stopping the instrument with Id \"{0}\" was {1}.", instrumentId, success ? "Successful." : "Unsuccessful.");
            }
            catch (Exception ex)
            {
                message = string.Format("Error stopping the instrument with Id \"{0}\":\r\n{1}", instrumentId, ex);
                instrument = new InstrumentStructure { Id = instrumentId };

                logger.Log(message, LogType.Error);
            }

            return new ServiceMessage { Type = messageType, Success = success, Data = instrument, Message = message };
        }

        /// <summary>
        /// Update the connection's settings using its id and a collection of settings.
        /// </summary>
        /// <param name="connectionId">Id of the connection to be updated.</param>
        /// <param name="settings">Collection of settings to update.</param>
        public IServiceMessage UpdateConnection(Guid connectionId, IEnumerable<KeyValuePair<string, string>> settings)
        {
            // A connection that is not found and an update that returns null both give success
            // false and a bare structure with the id, and neither is logged; only an exception is.
            IConnectionStructure connectionStructure = null;
            string message = null;
            string messageText = "Updating the connection with Id \"{0}\" was {1}.";
            string messageType = MessageType.UpdateConnection.ToString();
            bool success = false;

            try
            {
                IConnectionPoint oldConnection = instrumentController.FindConnection(connectionId);

                if (oldConnection == null)
                {
                    connectionStructure = new ConnectionStructure { Id = connectionId };
                }
                else
                {
                    // The controller returns a replacement connection point, and on success the
                    // reply describes that new connection rather than the old one.
                    IConnectionPoint newConnection = instrumentController.UpdateConnection(oldConnection, settings);

                    if (newConnection == null)
                    {
                        success = false;
                        connectionStructure = new ConnectionStructure { Id = connectionId };
                    }
                    else
                    {
                        success = true;
                        connectionStructure = newConnection.Connection.ConnectionStructure;
                    }
                }
                message = string.Format(messageText, connectionId, success ? "Successful." : "Unsuccessful.");
            }
            catch (Exception ex)
            {
                message = string.Format("Error: There was a problem updating the connection with Id \"{0}\":\r\n{1}", connectionId, ex);

                logger.Log(message, LogType.Error);

                connectionStructure = new ConnectionStructure { Id = connectionId };
            }

            return new ServiceMessage { Type = messageType, Success = success, Data = connectionStructure, Message = message };
        }

        /// <summary>
        /// Update the instrument's settings using its location and a collection of settings.
        /// </summary>
        /// <param name="location">Location of the instrument(s) to be updated.</param>
        /// <param name="settings">Collection of settings to update.</param>
        public IEnumerable<IServiceMessage> UpdateInstrument(int location, IEnumerable<KeyValuePair<string, string>> settings)
        {
            // The same settings are applied to every instrument at the location, and each reply's
            // success comes from that instrument's own result.
            string messageText = "Updating the instrument at location \"{0}\" was {1}.";
            string messageType = MessageType.UpdateInstrument.ToString();
            bool success = false;
            List<ServiceMessage> changeSettingsMessages = new List<ServiceMessage>();

            try
            {
                IEnumerable<IInstrumentPoint> instruments = instrumentController.FindInstruments(location);

                if (instruments.Count() < 1)
                {
                    var item = new InstrumentStructure { Settings = new DeviceSettings { Location = location } };
                    var apiMessage = new ServiceMessage { Type = messageType, Success = success, Data = item, Message = string.Format(messageText, location, success ? "Successful." : "Unsuccessful.") };
                    changeSettingsMessages.Add(apiMessage);
                }
                else
                {
                    foreach (var instrument in instruments)
                    {
                        // ChangeSettings returns one result per key and only the SaveSettings
                        // entry decides success; when that key is absent, FirstOrDefault yields a
                        // default pair whose value is false, so the update is reported
                        // unsuccessful.
                        success = instrument.ChangeSettings(settings).FirstOrDefault(r => r.Key.Equals("SaveSettings")).Value;

                        var apiMessage = new ServiceMessage { Type = messageType, Success = success, Data = instrument.Structure, Message = string.Format(messageText, location, success ? "Successful." : "Unsuccessful.") };
                        changeSettingsMessages.Add(apiMessage);
                    }
                }
            }
            catch (Exception ex)
            {
                var item = new InstrumentStructure { Settings = new DeviceSettings { Location = location } };
                var apiMessage = new ServiceMessage { Type = messageType, Success = success, Data = item, Message = string.Format("Error: There was a problem updating the instrument at location \"{0}\":\r\n{1}", location, ex) };

                logger.Log(apiMessage.Message, LogType.Error);
                changeSettingsMessages.Add(apiMessage);
            }

            return changeSettingsMessages;
        }

        /// <summary>
        /// Update the instrument's settings using its id and a collection of settings.
        /// </summary>
        /// <param name="instrumentId">Id of the instrument to be updated.</param>
        /// <param name="settings">Collection of settings to update.</param>
        public IServiceMessage UpdateInstrument(Guid instrumentId, IEnumerable<KeyValuePair<string, string>> settings)
        {
            // Same rule as the by-location overload: success is the SaveSettings entry of the
            // result, false when absent, and a missing instrument gives a structure with only the
            // id.
            InstrumentStructure instrument = null;
            string message = null;
            string messageText = "Updating the instrument with Id \"{0}\" was {1}.";
            string messageType = MessageType.UpdateInstrument.ToString();
            bool success = false;

            try
            {
                IInstrumentPoint instrumentPoint = instrumentController.FindInstrument(instrumentId);

                if (instrumentPoint == null)
                {
                    instrument = new InstrumentStructure { Id = instrumentId };
                }
                else
                {
                    success = instrumentPoint.ChangeSettings(settings).FirstOrDefault(r => r.Key.Equals("SaveSettings")).Value;
                    instrument = instrumentPoint.Structure as InstrumentStructure;
                }

                message = string.Format(messageText, instrumentId, success ? "Successful." : "Unsuccessful.");
            }
            catch (Exception ex)
            {
                message = string.Format("Error: There was a problem updating the instrument with Id \"{0}\":\r\n{1}", instrumentId, ex);

                logger.Log(message, LogType.Error);

                instrument = new InstrumentStructure { Id = instrumentId };
            }

            return new ServiceMessage { Type = messageType, Success = success, Data = instrument, Message = message };
        }

        /// <summary>
        /// Update the instrument's clock using its location.
        /// </summary>
        /// <param name="location">Location of the instrument(s) to be updated.</param>
        /// <param name="time">Clock time to set on the instrument, current UTC time if no value is specified.</param>
        public IEnumerable<IServiceMessage> UpdateInstrumentClock(int location, DateTimeOffset? time = null)
        {
            // time is passed unchanged to each instrument, null included, and each instrument at
            // the location gets its own reply.
            string messageText = "Updating the instrument clock at location \"{0}\" was {1}.";
            string messageType = MessageType.UpdateInstrumentClock.ToString();
            bool success = false;
            List<ServiceMessage> messages = new List<ServiceMessage>();

            try
            {
                IEnumerable<IInstrumentPoint> instruments = instrumentController.FindInstruments(location);

                if (instruments.Count() < 1)
                {
                    var item = new InstrumentStructure { Settings = new DeviceSettings { Location = location } };
                    var message = new ServiceMessage { Type = messageType, Success = success, Data = item, Message = string.Format(messageText, location, success ? "Successful." : "Unsuccessful.") };
                    messages.Add(message);
                }
                else
                {
                    foreach (var instrument in instruments)
                    {
                        // Each instrument's clock result is kept separately, so one failure does
                        // not mark the others as failed.
                        success = instrument.UpdateClock(time);

                        var message = new ServiceMessage { Type = messageType, Success = success, Data = instrument.Structure, Message = string.Format(messageText, location, success ? "Successful." : "Unsuccessful.") };
                        messages.Add(message);
                    }
                }
            }
            catch (Exception ex)
            {
                var item = new InstrumentStructure { Settings = new DeviceSettings { Location = location } };
                var message = new ServiceMessage { Type = messageType, Success = success, Data = item, Message = string.Format("Error: There was a problem updating the instrument clock at location \"{0}\":\r\n{1}", location, ex) };

                logger.Log(message.Message, LogType.Error);

                messages.Add(message);
            }

            return messages;
        }

        /// <summary>
        /// Update the instrument's clock using its id.
        /// </summary>
        /// <param name="instrumentId">Id of the instrument to be updated.</param>
        /// <param name="time">Clock time to set on the instrument, current UTC time if no value is specified.</param>
        public IServiceMessage UpdateInstrumentClock(Guid instrumentId, DateTimeOffset? time = null)
        {
            // A missing instrument gives success false and a structure with only the id; otherwise
            // the reply carries the instrument's structure after the clock call.
            InstrumentStructure instrument = null;
            string message = null;
            string messageText = "Updating the clock for the instrument with Id \"{0}\" was {1}.";
            string messageType = MessageType.UpdateInstrumentClock.ToString();
            bool success = false;

            try
            {
                IInstrumentPoint instrumentPoint = instrumentController.FindInstrument(instrumentId);

                if (instrumentPoint == null)
                {
                    instrument = new InstrumentStructure { Id = instrumentId };
                }
                else
                {
                    success = instrumentPoint.UpdateClock(time);
                    instrument = instrumentPoint.Structure as InstrumentStructure;
                }

                message = string.Format(messageText, instrumentId, success ? "Successful." : "Unsuccessful.");
            }
            catch (Exception ex)
            {
                message = string.Format("Error: There was a problem updating the clock for the instrument with Id \"{0}\":\r\n{1}", instrumentId, ex);

                logger.Log(message, LogType.Error);

                instrument = new InstrumentStructure { Id = instrumentId };
            }

            return new ServiceMessage { Type = messageType, Success = success, Data = instrument, Message = message };
        }

        /// <summary>
        /// Update this Data Collector name.
        /// </summary>
        /// <param name="name">Name of the destination Data Collector.</param>
        /// <param name="serviceAddress">Service address of the destination Data Collector.</param>
        public IServiceMessage UpdateNodeName(string serviceAddress, string name)
        {
            // Data is the string returned by the controller's rename, or an empty string when the
            // name is rejected or the rename throws.
            string message = null;
            string messageType = MessageType.UpdateNodeName.ToString();
            bool success = false;
            string returnValue = string.Empty;

            try
            {
                // A null or empty name is refused before the controller is called, logged as an
                // error and returned as unsuccessful.
                if (string.IsNullOrEmpty(name))
                {
                    message = "Error: There was a problem updating the data collector name, name cannot be null or empty.";

                    logger.Log(message, LogType.Error);
                }
                else
                {
                    // Success here means the controller call returned without throwing; its return
                    // value is passed back as is.
                    returnValue = instrumentController.UpdateDataCollectorName(name);
                    message = string.Format("Updating the data collector name to \"{0}\" was successful.", name);
                    success = true;
                }
            }
            catch (Exception ex)
            {
                message = string.Format("Error: There was a problem updating the data collector name to \"{0}\":\r\n{1}", name, ex);

                logger.Log(message, LogType.Error);
            }

            return new ServiceMessage { Type = messageType, Success = success, Data = returnValue, Message = message };
        }

        /// <summary>
        /// Create a consumer to process the sample queue for batching.
        /// </summary>
        protected void InitializeSampleWorker()
        {
            // The loop runs until cancellation is requested and the queue is empty, so records
            // queued before Dispose are still written after cancelling. For example, with 2500
            // records waiting, three passes write batches of 1000, 1000 and 500. Because the token
            // is also given to StartNew, a token cancelled before the task starts keeps it from
            // running.
            sampleWorker = Task.Factory.StartNew(() =>
            {
                while (!cancellationToken.IsCancellationRequested || sampleQueue.Count > 0)
                {
                    // Each pass first sleeps MaxBatchSize milliseconds, 1000 ms, so passes come at
                    // most about once a second whether or not the queue holds records.
                    Thread.Sleep(MaxBatchSize);

                    // Popping and writing happen under stopLock, shared with Dispose, so the
                    // controller is not disposed in the middle of a batch.
                    lock (stopLock)
                    {
                        IList<IDeviceRecord> records = new List<IDeviceRecord>();
                        IDeviceRecord record = null;

                        do
                        {
                            // A null from Pop ends the batch; a batch also ends once it holds
                            // MaxBatchSize records, leaving the rest for later passes.
                            record = this.sampleQueue.Pop();

                            if (record != null)
                            {
                                records.Add(record);
                            }
                        }
                        while (record != null && records.Count < MaxBatchSize);

                        // sleeps if the queue is empty,
                        // this prevents this loop from constantly executing & taking up CPU resources
                        if (records.Count < 1)
                        {
                            continue;
                        }

                        try
                        {
                            // The whole batch is written in one cache call; when it fails, the
                            // error is logged and the records already popped for it are not put
                            // back on the queue.
                            this.cacheController.RecordDataBatch(records);
                        }
                        catch (Exception ex)
                        {
                            logger.Log(string.Format("Error: There was an error recording the data batch to cache.\r\n{0}", ex.ToString()), LogType.Error);
                            continue;
                        }
                    }
                }

                // Ending by throwing on the same token marks the task as cancelled rather than
                // completed, which Dispose sees as an OperationCanceledException and logs at Debug
                // level.
                if (cancellationToken.IsCancellationRequested)
                {
                    cancellationToken.Token.ThrowIfCancellationRequested();
                }
            }, cancellationToken.Token);
        }

        /// <summary>
        /// Remove an instrument by id.
        /// </summary>
        /// <param name="instrumentId">Id of the instrument to remove.</param>
        protected ServiceMessage RemoveInstrumentById(Guid instrumentId)
        {
            // An instrument that is already absent counts as removed: success true and a structure
            // with only the id. Otherwise the structure is captured before removal so the reply
            // still describes the removed instrument, and success is the controller's result.
            bool success = false;
            string message = null;
            string messageType = MessageType.RemoveInstrument.ToString();
            InstrumentStructure instrument = null;

            try
            {
                IInstrumentPoint instrumentPoint = instrumentController.FindInstrument(instrumentId);

                if (instrumentPoint == null)
                {
                    success = true;
                    instrument = new InstrumentStructure { Id = instrumentId };
                }
                else
                {
                    instrument = instrumentPoint.Structure as InstrumentStructure;
                    success = instrumentController.RemoveInstrument(instrumentPoint);
                }

                message = string.Format("Removing the instrument with Id \"{0}\" was {1}.", instrumentId, success ? "Successful." : "Unsuccessful.");
            }
            catch (Exception ex)
            {
                message = string.Format("Error: There was a problem removing the instrument with Id \"{0}\":\r\n{1}", instrumentId, ex);

                instrument = new InstrumentStructure { Id = instrumentId };

                logger.Log(message, LogType.Error);
            }

            return new ServiceMessage { Type = messageType, Success = success, Data = instrument, Message = message };
        }

        #endregion Methods
    }
}
