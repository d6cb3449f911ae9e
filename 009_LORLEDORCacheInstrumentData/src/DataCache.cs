using NHibernate;
using NHibernate.Linq;
using System;
using System.Collections.Generic;
using System.Data;
using System.IO;
using System.Linq;
using System.Runtime.Serialization;
using System.Xml.Linq;
using System.Text.RegularExpressions;
using LORLEDOR.DataStructures;

namespace LORLEDOR.Cache.Instrument.Data
{
    public partial class DataCache : IDataCache, IUnitOfWork, IDisposable
    {
        /// <summary>
        /// NHibernate transaction member
        /// </summary>
        private ITransaction transaction = null;
        
        /// <summary>
        /// *******************
        /// ** Public Members *
        /// *******************
        /// </summary>
        #region Public Members

        /// <summary>
        /// NHibernate session factory
        /// </summary>
        private ISessionFactory sessionFactory = null;

        /// <summary>
        /// NHibernate current session
        /// </summary>
        /// <remarks>Can not use a lock on a property</remarks>
        private ISession CurrentSession = null;

        /// <summary>
        /// NHibernate current stateless session
        /// </summary>
        /// <remarks>Can not use a lock on a property</remarks>
        private IStatelessSession CurrentStatelessSession = null;

        //used to protect opening a session with multiple threads
        static private object sessionLock = new Object();

        //used protect disposal from multiple threads
        private object disposeLock = new Object();

        /// <summary>
        /// Cache constructor for read/write session
        /// </summary>
        /// <param name="sessionFactory"></param>
        /// <param name="useStateless"></param>
        public DataCache(ISessionFactory sessionFactory, bool useStateless)
        {
            // The lock is static, so session opening is serialised across all DataCache instances
            // that share the factory.
            lock (sessionLock)
            {
                //save the session
                this.sessionFactory = sessionFactory;

                //create stateless or read/write session
                if (useStateless)
                {
                    //open the session
                    CurrentStatelessSession = this.sessionFactory.OpenStatelessSession();

                    //create the transaction
                    transaction = CurrentStatelessSession.BeginTransaction(IsolationLevel.ReadCommitted);
                }
                else
                {
                    //open the session
                    CurrentSession = this.sessionFactory.OpenSession();
                    // With FlushMode.Auto, pending saves are flushed before queries run, so the
                    // lookups in CreateSettingKeyValues can see properties created earlier in the
                    // same transaction.
                    CurrentSession.FlushMode = FlushMode.Auto;

                    //create the transaction
                    transaction = CurrentSession.BeginTransaction(IsolationLevel.ReadCommitted);
                }
            }
        }

        /// <summary>
        /// Cache constructor for read only session
        /// </summary>
        /// <param name="sessionFactory"></param>
        /// <param name="isolationLevel"></param>
        public DataCache(ISessionFactory sessionFactory, System.Data.IsolationLevel isolationLevel)
        {
            // This constructor never opens a stateless session, so the stateless-only methods
            // cannot be used on an instance built this way.
            lock (sessionLock)
            {
                //save the session
                this.sessionFactory = sessionFactory;

                //open the session
                CurrentSession = this.sessionFactory.OpenSession();
                CurrentSession.FlushMode = FlushMode.Auto;

                //create the transaction
                transaction = CurrentSession.BeginTransaction(isolationLevel);
            }
        }

        /// <summary>
        /// Starts a transaction on the current session
        /// </summary>
        public void BeginTransaction()
        {            
            if (CurrentStatelessSession != null)
            {
                transaction = CurrentStatelessSession.BeginTransaction();
            }
            else if (CurrentSession != null)
            {
                transaction = CurrentSession.BeginTransaction();
            }
        }

        /// <summary>
        /// Commit the current transaction
        /// </summary>
        public void Commit()
        {
            // Commit throws if the constructor's transaction was already committed or rolled back.
            // It is not retried.
            if (transaction.IsActive)
            {
                transaction.Commit();
            }
            else
            {
                throw new Exception("Error commiting transaction: The transaction was not active.");
            }
        }

        /// <summary>
        /// Create a new channel setting
        /// </summary>
        /// <param name="channel">The associated channel</param>
        /// <param name="settings">The settings</param>
        /// <returns>The created channel setting</returns>
        /// <remarks>For creating a full channel use CreateChannel instead.</remarks>
        public ChannelSetting CreateChannelSetting(Channel channel, IList<KeyValuePair<string, string>> settings)
        {
            //create the channel setting
            ChannelSetting channelSetting = new ChannelSetting();
            channelSetting.Channel = channel;
            // new Guid() is the all-zero Guid. It is only a placeholder until the real hash is set
            // below, after the key/values exist.
            channelSetting.Hash = new Guid();

            //create the channel setting
            CurrentSession.SaveOrUpdate(channelSetting);

            //process the key/values, create the ids, and add it to the channel override object                            
            var kvps = CreateSettingKeyValues(channelSetting, settings);

            //update the channel override            
            channelSetting.Settings = kvps;
            // The setting is saved first so it has an id before its key/values refer to it. Only
            // then can the hash be computed from the finished list and the row updated.
            channelSetting.Hash = GetHash(kvps);

            //update the override
            CurrentSession.SaveOrUpdate(channelSetting);

            //return the channel
            return channelSetting;
        }

        /// <summary>
        /// Create a channel record
        /// </summary>
        /// <param name="channelId">The channel's id</param>
        /// <param name="channelSettingId">The channel's setting id</param>
        /// <param name="value">The channel's value</param>
        /// <param name="quality">The channel's quality</param>
        /// <param name="alarmStatus">The channel's alarm status</param>
        /// <param name="recordedAt">The time the sample this channel belongs to was recorded at</param>
        /// <returns>The created channel record</returns>
        /// <remarks>For creating a full channel record use CreateSample instead.</remarks>
        public ChannelRecord CreateChannelRecord(Guid channelId, Guid channelSettingId, double value, Core.DataQuality quality, string alarmStatus, DateTime? recordedAt)
        {
            //create a channel record to return
            ChannelRecord channelRecord = new ChannelRecord
            {
                Value = value,
                Quality = quality,
                AlarmStatus = alarmStatus,
                RecordedAt = recordedAt,
                Channel = CurrentSession.Load<Data.Channel>(channelId),
                ChannelSetting = CurrentSession.Load<Data.ChannelSetting>(channelSettingId),
            };

            //save to db
            CurrentSession.Save(channelRecord);

            //return the channel record
            return channelRecord;
        }

        /// <summary>
        /// Create a channel
        /// </summary>
        /// <param name="identifier">The channel's identifier</param>
        /// <param name="channelType">The channel's type</param>
        /// <param name="name">The channel's name</param>
        /// <param name="label">The channel's label</param>
        /// <param name="enabled">The channel's enabled status</param>
        /// <param name="instrument">The channel's instrument</param>
        /// <param name="settings">The settings</param>
        /// <returns>The created channel</returns>
        public Channel CreateChannel(int identifier, string channelType, string name, string label, bool enabled, Instrument instrument, IList<KeyValuePair<string, string>> settings)
        {
            //create the channel record
            Channel channel = new Channel
            {
                Identifier = identifier,
                ChannelType = channelType,
                Name = name,
                Label = label,
                Enabled = enabled,
                Instrument = instrument
            };
            // This first hash is taken before the setting exists. It is recomputed below once
            // Setting is attached, since the string form may include it.
            channel.Hash = GetHash(channel);

            //save it to attach it to the instrument
            CurrentSession.SaveOrUpdate(channel);

            //create the channel override
            channel.Setting = CreateChannelSetting(channel, settings);

            //update the hash with the channel override
            channel.Hash = GetHash(channel);

            //save to database
            CurrentSession.SaveOrUpdate(channel);

            //return the channel
            return channel;
        }

        public Instrument CreateInstrument(string serialNumber, string model, string productName, int location, IList<KeyValuePair<string, string>> settings, IList<KeyValuePair<string, string>> status)
        {
            //create the instrument
            Instrument instrument = new Instrument
            {
                SerialNumber = serialNumber,
                Model = model,
                ProductName = productName,
                Location = location
            };

            //save it to be able to attach it to override
            CurrentSession.Save(instrument);
            
            //create the instrument override
            instrument.Setting = CreateInstrumentSetting(instrument, settings);            
            // Setting and status are created after the instrument is saved because each holds a
            // reference to it.
            instrument.Status = CreateInstrumentStatus(instrument, status);
            
            //return the model with the associated override
            return instrument;
        }        
        
        /// <summary>
        /// Create an instrument setting
        /// </summary>
        /// <param name="instrument">The instrument the setting belongs to</param>
        /// <param name="settings">The settings</param>
        /// <returns>The instrument's setting</returns>
        public InstrumentSetting CreateInstrumentSetting(Instrument instrument, IList<KeyValuePair<string, string>> settings)
        {
            //create the instrument setting
            InstrumentSetting instrumentSetting = new InstrumentSetting();
            instrumentSetting.Instrument = instrument;
            instrumentSetting.Hash = new Guid();

            //save the setting
            CurrentSession.Save(instrumentSetting);

            //process the key/values, create the ids, and add it to the instrument settings object                            
            var kvps = CreateSettingKeyValues(instrumentSetting, settings);

            //update the instrument override
            instrumentSetting.Settings = kvps;
            instrumentSetting.Hash = GetHash(kvps);

            //update the database
            CurrentSession.Update(instrumentSetting);

            //return the setting
            return instrumentSetting;
        }

        /// <summary>
        /// Create an instrument status
        /// </summary>
        /// <param name="instrument">The instrument the status belongs to</param>
        /// <param name="status">The status values</param>
        /// <returns>The instrument's status</returns>
        public InstrumentStatus CreateInstrumentStatus(Instrument instrument, IList<KeyValuePair<string, string>> status)
        {
            //create the instrument status
            InstrumentStatus instrumentStatus = new InstrumentStatus();
            instrumentStatus.Instrument = instrument;
            instrumentStatus.Hash = new Guid();

            //save the setting
            CurrentSession.Save(instrumentStatus);

            //process the key/values, create the ids, and add it to the instrument overrides object                            
            var kvps = CreateSettingKeyValues(instrumentStatus, status);

            //update the setting
            instrumentStatus.Settings = kvps;
            instrumentStatus.Hash = GetHash(kvps);

            //save it to the database
            CurrentSession.Update(instrumentStatus);

            //return the instrument status
            return instrumentStatus;
        }

        /// <summary>
        /// Create a Property
        /// </summary>
        /// <param name="value">The value of the Property</param>
        /// <returns>The saved Property</returns>
        public Property CreateProperty(string value)
        {
            //create the property
            Property property = new Property { Value = value };

            //save it to the database
            CurrentSession.Save(property);

            //return the property
            return property;
        }

        /// <summary>
        /// Create Setting KeyValues
        /// </summary>
        /// <param name="channelSetting">The setting to attach the keyValues to</param>
        /// <param name="settings">The settings as name/value pairs</param>
        /// <returns>The KeyValues created from the settings</returns>
        public IList<ChannelSettingKeyValue> CreateSettingKeyValues(ChannelSetting channelSetting, IList<KeyValuePair<string, string>> settings)
        {
            //create the keyValues
            IList<ChannelSettingKeyValue> keyValues = CreateSettingKeyValues<ChannelSettingKeyValue>(settings);

            //update with the channelSetting and save it
            foreach (ChannelSettingKeyValue keyValue in keyValues)
            {
                keyValue.Setting = channelSetting;
                CurrentSession.SaveOrUpdate(keyValue);
            }

            //return the final keyValues
            return keyValues;
        }

        /// <summary>
        /// Create Setting KeyValues
        /// </summary>
        /// <param name="instrumentSetting">The setting to attach the keyValues to</param>
        /// <param name="settings">The settings as name/value pairs</param>
        /// <returns>The KeyValues created from the settings</returns>
        public IList<InstrumentSettingKeyValue> CreateSettingKeyValues(InstrumentSetting instrumentSetting, IList<KeyValuePair<string, string>> settings)
        {
            //create the keyValues
            IList<InstrumentSettingKeyValue> keyValues = CreateSettingKeyValues<InstrumentSettingKeyValue>(settings);
            
            //update with the instrumentSetting and save it
            foreach (InstrumentSettingKeyValue keyValue in keyValues)
            {
                keyValue.Setting = instrumentSetting;
                CurrentSession.SaveOrUpdate(keyValue);
            }

            //return the final keyValues
            return keyValues;
        }

        /// <summary>
        /// Create Setting KeyValues
        /// </summary>
        /// <param name="instrumentStatus">The status to attach the keyValues to</param>
        /// <param name="settings">The settings as name/value pairs</param>
        /// <returns>The KeyValues created from the settings</returns>
        public IList<InstrumentStatusKeyValue> CreateSettingKeyValues(InstrumentStatus instrumentStatus, IList<KeyValuePair<string, string>> settings)
        {
            //create the keyValues
            IList<InstrumentStatusKeyValue> keyValues = CreateSettingKeyValues<InstrumentStatusKeyValue>(settings);

            //update with the instrumentSetting and save it
            foreach (InstrumentStatusKeyValue keyValue in keyValues)
            {
                keyValue.Status = instrumentStatus;
                CurrentSession.SaveOrUpdate(keyValue);
            }

            //return the final keyValues
            return keyValues;
        }

        /// <summary>
        /// Create a channel record
        /// </summary>
        /// <param name="sample">The channel's parent sample</param>
        /// <param name="channelId">The channel's id</param>
        /// <param name="channelSettingId">The channel's setting id</param>
        /// <param name="value">The channel's value</param>
        /// <param name="faults">The channel's faults</param>
        /// <param name="alarmStatus">The channel's alarm status</param>
        /// <param name="recordedAt">The time the sample this channel belongs to was recorded at</param>
        /// <returns>The created channel record</returns>
        public ChannelRecord CreateStatelessChannelRecord(Sample sample, Guid channelId, Guid channelSettingId, double value, IEnumerable<string> faults, string alarmStatus, DateTimeOffset? recordedAt)
        {
            //create a channel record to return
            var now = DateTime.Now;

            // Each fault string is left-joined against the stored properties. A fault with no
            // matching row maps to null here and is inserted below. Duplicate fault strings make
            // ToDictionary throw ArgumentException. A null faults list yields no faults at all.
            var propertyDct = (faults == null) ? new Dictionary<string, Property>() :
                                faults.GroupJoin(CurrentStatelessSession.Query<Property>(),
                                                p => p,
                                                dbProp => dbProp.Value,
                                                (p, pdbProp) => new {p = p, pdbProp = pdbProp})
                                .SelectMany(a => a.pdbProp.DefaultIfEmpty(), 
                                            (a, mp) => new KeyValuePair<string, Property>(a.p, mp))
                                .ToDictionary(kvp => kvp.Key, kvp => kvp.Value);

            
            // ToArray takes a snapshot because the dictionary entries are replaced inside the loop
            // below, and changing the dictionary while enumerating it would throw.
            var blankFaultTypes = propertyDct.Where(ap => ap.Value == null).ToArray();
            var channelRecord = new ChannelRecord
            {
                CreatedOn = now,
                ModifiedOn = now,
                Value = value,
                AlarmStatus = alarmStatus,
                RecordedAt = recordedAt.Value.LocalDateTime,
                Channel = new Channel(channelId),
                ChannelSetting = new ChannelSetting(channelSettingId),
                Sample = sample
            };

            //creating new Properties not in database
            foreach (var blankFaultType in blankFaultTypes)
            {
                var newProperty = new Property
                {
                    Value = blankFaultType.Key,
                    CreatedOn = now,
                    ModifiedOn = now
                };
                // The new property replaces the null entry before insertion, so every fault built
                // below refers to a non-null Property.
                propertyDct[blankFaultType.Key] = newProperty;
                CurrentStatelessSession.Insert(newProperty);
            }

            //attach the faults to the channel record
            channelRecord.Faults = propertyDct.Select(p => new ChannelRecordFault
            {
                ChannelRecord = channelRecord,
                Value = p.Value,
                CreatedOn = now,
                ModifiedOn = now
            }).ToList();

            //save to db
            CurrentStatelessSession.Insert(channelRecord);
            // The stateless session does not cascade, so each fault is inserted explicitly after
            // its channel record. The record has to be inserted first so the fault can refer to
            // it.
            foreach (var channelRecordFault in channelRecord.Faults)
            {
                CurrentStatelessSession.Insert(channelRecordFault);
            }
            
            //return the channel record
            return channelRecord;
        }

        /// <summary>
        /// Create a sample
        /// </summary>
        /// <param name="record">The new data</param>
        /// <param name="instrument">The instrument to attach the new record</param>
        /// <returns>The created record</returns>
        public Sample CreateStatelessSample(IDeviceRecord record, Data.Instrument instrument)
        {
            //create a sample to return
            var now = DateTime.Now;
            // TimeStamp must have a value or .Value throws. Its DateTime part keeps the clock time
            // and drops the offset. A missing SampleTime becomes 0.
            var sample = new Sample { Instrument = instrument, RecordedAt = record.TimeStamp.Value.DateTime, Location = record.Location,
                InstrumentSetting = instrument.Setting,
                InstrumentStatus = instrument.Status,
                CreatedOn = now,
                ModifiedOn = now,
                SampleTime = (int) (record.SampleTime ?? 0)
            };

            //insert sample into database
            CurrentStatelessSession.Insert(sample);

            //create the channel records
            sample.ChannelRecords = new List<ChannelRecord>();

            //match the channels from the instrument to the incoming channel record
            var channels = record.Channels.Join(instrument.Channels, cs => new { cs.Id, cs.ChannelType }, c => new { Id = c.Identifier, c.ChannelType },
                      (cs, c) => new { Channel = c, ChannelStatus = cs })
                .ToArray();

            //cycle through the incoming channel records
            foreach (var channel in channels)
            {
                //create the channel record
                var channelRecord = CreateStatelessChannelRecord(sample, channel.Channel.Id, channel.Channel.Setting.Id, double.Parse(channel.ChannelStatus.Value), channel.ChannelStatus.FaultList, channel.ChannelStatus.AlarmStatus, sample.RecordedAt);

                //add it to the list
                sample.ChannelRecords.Add(channelRecord);
            }

            //return the sample
            return sample;
        }

        /// <summary>
        /// Delete the samples created before the given date
        /// </summary>
        public void DeleteOldData(DateTime date)
        {
            // This is an HQL bulk delete. It bypasses the session cache and cascades, so samples
            // already loaded in this session stay in memory.
            var query = CurrentSession.CreateQuery("Delete From Sample Where CreatedOn < (:cacheDate);");
            query.SetParameter("cacheDate", date);
            query.ExecuteUpdate();
        }     

        /// <summary>
        /// Cleanup function
        /// </summary>
        public void Dispose()
        {
            // Failures during rollback or close are swallowed so that cleanup always reaches the
            // final nulling. After Dispose, every other method fails on the null session.
            lock (disposeLock)
            {
                //rollback and dispose the transaction
                try
                {
                    // Rolling back here discards anything not committed. Callers must Commit
                    // before disposing.
                    if (transaction.IsActive)
                    {
                        transaction.Rollback();
                    }

                    transaction.Dispose();
                }
                catch (Exception) { }

                //close and dispose the session
                try
                {
                    if (CurrentSession != null)
                    {
                        if (CurrentSession.IsOpen)
                        {
                            CurrentSession.Close();
                        }

                        CurrentSession.Dispose();
                    }
                }
                catch (Exception) { }
                try
                {
                    if (CurrentStatelessSession != null)
                    {
                        if (CurrentStatelessSession.IsOpen)
                        {
                            CurrentStatelessSession.Close();
                        }

                        CurrentStatelessSession.Dispose();
                    }
                }
                catch (Exception) { }

                //empty the objects
                sessionFactory = null;
                transaction = null;
                CurrentSession = null;
                CurrentStatelessSession = null;
            }
        }

        /// <summary>
        /// Get the hash of a list of objects
        /// </summary>
        /// <typeparam name="T">The type of the objects</typeparam>
        /// <param name="data">The list of objects</param>
        /// <returns>A Guid of the list of objects</returns>
        public Guid GetHash<T>(IList<T> data)
        {
            //get the GUID
            return Core.Utility.GetGuid<T>(data);
        }

        /// <summary>
        /// Get the hash of an object
        /// </summary>
        /// <param name="data">The object</param>
        /// <returns>A Guid for an object</returns>
        public Guid GetHash(object data)
        {
            //get the GUID
            return Core.Utility.GetGuid(data.ToString());
        }

        /// <summary>
        /// Rollback the current transaction
        /// </summary>
        public void RollBack()
        {
            if (transaction.IsActive)
            {
                transaction.Rollback();
            }            
        }

        /// <summary>
        /// Find all hashes for a particular instrument
        /// </summary>
        /// <returns>The flash hash for the instrument</returns>
        public IDictionary<string, InstrumentHashes> SelectAllInstrumentHashes()
        {
            //get the instrumentquery
            var instruments = GetFullyLoadedInstruments(null, null);

            //check if there was a match
            if (!instruments.Any())
            {
                // With no instruments this returns null, not an empty dictionary.
                return null;
            }

            //create the hash
            return instruments.Select(i => new
            {
                i.SerialNumber,
                Hashes = new InstrumentHashes()
                {
                    Instrument = i,
                    InstrumentSetting = i.Setting.Hash,
                    InstrumentStatus = i.Status.Hash,
                    Channels = i.Channels.ToDictionary(c => GetChannelKey(c.Identifier, c.ChannelType), c => c.Hash),
                    ChannelSettings = i.Channels.ToDictionary(c => GetChannelKey(c.Identifier, c.ChannelType), c => c.Setting.Hash),
                }
            }).ToDictionary(i => i.SerialNumber, i => i.Hashes);
        }

        /// <summary>
        /// Find a channel for an instrument
        /// </summary>
        /// <param name="serialNumber">The serialNumber of the instrument</param>
        /// <param name="identifier">The identifier of the channel</param>
        /// <param name="channelType">The type of the channel</param>
        /// <returns>The channel</returns>
        public Channel SelectChannel(string serialNumber, int identifier, string channelType)
        {            
            var set = from c in CurrentSession.Query<Data.Channel>()
                      join i in CurrentSession.Query<Data.Instrument>() on c.Instrument.Id equals i.Id
                      where i.SerialNumber == serialNumber && c.Identifier == identifier && c.ChannelType == channelType
                      select c;
            // The result of this query is not used. The joined query above produces the return
            // value.
            var result = CurrentSession.Query<Channel>().FirstOrDefault(c => c.Instrument.SerialNumber == serialNumber && c.Identifier == identifier && c.ChannelType == channelType);

            //return the first instrument (or null) 
            return set.FirstOrDefault();
        }    

        /// <summary>
        /// Find instrument records 
        /// </summary>
        /// <param name="location">The location of the instrument</param>
        /// <param name="startDate">The start of the date range</param>
        /// <param name="endDate">The end of the date range</param>
        /// <param name="timeStampDescending">Default is FIFO, set to true for FILO ordering</param>
        /// <param name="page">The page set to obtain</param>
        /// <param name="pageSize">The amount of samples per page</param>
        /// <returns>The instrument records in the order shown from the database (by timestamp)</returns>
        /// <remarks>This overload returns a limited set of results.
        /// Limitations:
        ///     1) Set start and end date to null if time filter is not desired
        ///     2) Set page to 0 if page filter is not desired
        /// </remarks>
        public IEnumerable<IDeviceRecord> SelectDeviceRecords(int location, DateTime? startDate = null, DateTime? endDate = null, bool timeStampDescending = false, int page = 1, int pageSize = 100)
        {
            //search for all samples in the time range from StartDate to EndDate            
            return GetFullyLoadedSamples(null, null, location, startDate, endDate, timeStampDescending, page, pageSize).Select(ins => new DeviceRecord()
            {                
                //system properties
                TimeStamp = ins.RecordedAt,
                SampleTime = (uint)ins.SampleTime,
                Location = ins.Location,

                //instrument properties
                InstrumentStatus = BuildSettingObject(new DeviceStatus() { Buffering = false, Communicating = true, Initialized = true, NewData = false, Running = true, Sampling = true, StatusList = new List<KeyValuePair<string, bool>>() }, ins.InstrumentStatus.Settings.Select(s => new KeyValuePair<string, string>(s.Name.Value, s.Value.Value)).ToArray()),
                InstrumentSettings = BuildSettingObject(new DeviceSettings(), ins.InstrumentSetting.Settings.Select(s => new KeyValuePair<string, string>(s.Name.Value, s.Value.Value)).ToArray()),

                //channel properties
                Channels = ins.ChannelRecords.Select(c => new DataStructures.ChannelRecord()
                {
                    Settings = BuildSettingObject(new ChannelSettings(), c.ChannelSetting.Settings.Select(s => new KeyValuePair<string, string>(s.Name.Value, s.Value.Value)).ToArray()),
                    ChannelType = c.Channel.ChannelType,
                    FaultList = c.Faults.Select(f => f.Value.Value).ToList(),
                    Label = c.Channel.Label,
                    Value = c.Value.ToString(),
                    AlarmStatus = c.AlarmStatus,
                    Id = c.Channel.Identifier
                }).OrderBy(c => c.Id).ThenBy(c => c.ChannelType).ToList<IChannelRecord>(),

                Type = Core.SampleType.Streaming.ToString()
            }).ToArray();
        }

        /// <summary>
        /// Return the number of data points
        /// </summary>
        /// <param name="location">The location of the instrument</param>
        /// <param name="startDate">The start of the date range</param>
        /// <param name="endDate">The end of the date range</param>
        /// <returns>The number of data points for the location</returns>
        public int DeviceRecordCount(int? location = null, DateTime? startDate = null, DateTime? endDate = null)
        {
            //return the count
            return DeviceRecordsQuery(location, startDate, endDate).Count();
        }

        /// <summary>
        /// Find an instrument in the session
        /// </summary>
        /// <param name="serialNumber">The serial number of the instrument</param>
        /// <param name="location">The location of the instrument</param>
        /// <returns>The instrument with the particular serialNumber and location in the session, or null if it is missing</returns>
        public Instrument SelectInstrument(string serialNumber = null, int? location = null)
        {
            //return the first instrument (or null) 
            return GetFullyLoadedInstruments(serialNumber, location).FirstOrDefault();
        }

        /// <summary>
        /// Find the instruments in the session
        /// </summary>
        /// <param name="serialNumber">The serial number of the instrument</param>
        /// <param name="location">The location of the instrument</param>
        /// <returns>The instrument with the particular serialNumber and location in the session, or null if it is missing</returns>
        public IEnumerable<Instrument> SelectInstruments(string serialNumber = null, int? location = null)
        {
            //return instruments
            return GetFullyLoadedInstruments(serialNumber, location).ToArray();
        }

        /// <summary>
        /// Find the highest timestamp in the database (for filling data gaps)
        /// </summary>
        /// <param name="location">The location of the instrument</param>
        /// <param name="instrument">The instrument</param>
        /// <returns>The highest timestamp in the database</returns>
        public DateTimeOffset? SelectLatestRecordTimestamp(int? location = null, Instrument instrument = null)
        {
            //handle null
            var timeValue = DeviceRecordsQuery(location, instrument: instrument).OrderByDescending(s => s.RecordedAt).Select(i => i.RecordedAt).FirstOrDefault();
            DateTimeOffset? timeStampOffset = null;
            // FirstOrDefault returns DateTime.MinValue when there are no samples, so the value is
            // clamped to DateTimeOffset.MinValue instead of letting the constructor throw. The
            // upper branch guards the same way against values out of range.
            if (timeValue.ToUniversalTime() <= DateTimeOffset.MinValue.UtcDateTime)
            {
                timeStampOffset = DateTimeOffset.MinValue;
            }
            else if (timeValue.ToUniversalTime() >= DateTimeOffset.MaxValue.UtcDateTime)
            {
                timeStampOffset = DateTimeOffset.MaxValue;
            }
            else
            {
                // The DateTimeOffset constructor takes its offset from the value's Kind, so a
                // value of unspecified Kind is treated as local time.
                timeStampOffset = new DateTimeOffset(timeValue);
            }

            return timeStampOffset;
        }

        /// <summary>
        /// Find instrument records at a particular time
        /// </summary>
        /// <param name="timeStamp">The time for the records</param>
        /// <param name="location">The location of the instrument</param>
        /// <returns>Instrument records with the timeStamp and location</returns>
        public IEnumerable<IDeviceRecord> SelectRecordsByTimestamp(DateTime timeStamp, int? location = null)
        {
            //search for all samples recorded at the timestamp
            return GetFullyLoadedSamples(null, timeStamp, location).Select(ins => new DeviceRecord()
            {
                //system properties
                TimeStamp = ins.RecordedAt,
                SampleTime = (uint)ins.SampleTime,
                Location = ins.Location,

                //instrument properties                
                InstrumentStatus = new DeviceStatus()
                {
                    Communicating = true,
                    Initialized = true,
                    Running = true,
                    NewData = true,
                    Sampling = true,
                    LastContact = ins.RecordedAt,
                    StatusList = BuildSettingObject(new List<KeyValuePair<string, bool>>(), ins.InstrumentStatus.Settings.Select(s => new KeyValuePair<string, string>(s.Name.Value, s.Value.Value)).ToArray())
                },

                InstrumentSettings = BuildSettingObject(new DeviceSettings(), ins.InstrumentSetting.Settings.Select(s => new KeyValuePair<string, string>(s.Name.Value, s.Value.Value)).ToArray()),

                //channel properties
                Channels = ins.ChannelRecords.Select(c => new DataStructures.ChannelRecord()
                {
                    Settings = BuildSettingObject(new ChannelSettings(), c.ChannelSetting.Settings.Select(s => new KeyValuePair<string, string>(s.Name.Value, s.Value.Value)).ToArray()),
                    ChannelType = c.Channel.ChannelType,
                    FaultList = c.Faults.Select(f => f.Value.Value).ToList(),
                    Label = c.Channel.Label,
                    Value = c.Value.ToString(),
                    AlarmStatus = c.AlarmStatus,
                    Id = c.Channel.Identifier
                }).OrderBy(c => c.Id).ThenBy(c => c.ChannelType).ToList<IChannelRecord>(),
            }).ToArray();
        }

        /// <summary>
        /// Check if a particular record with timestamp and location exists in the database
        /// </summary>
        /// <param name="timeStamp">The timestamp of the record</param>
        /// <param name="location">The location of the record</param>
        /// <returns>Whether an instrument was found with the given timestamp and location</returns>
        public bool RecordExists(DateTime timeStamp, int location)
        {
            // Whichever session this instance opened is the one used, so the check works under
            // both constructors.
            return (CurrentSession != null ? CurrentSession.Query<Sample>().Where(s => s.RecordedAt == timeStamp && s.Location == location).Select(s => s.Id) :
                        CurrentStatelessSession.Query<Sample>().Where(s => s.RecordedAt == timeStamp && s.Location == location).Select(s => s.Id)
            ).ToArray().Count() > 0;
        }

        /// <summary>
        /// Update a channel in the database with the new values
        /// </summary>
        /// <param name="identifier">The channel's identifier</param>
        /// <param name="channelType">The channel's type</param>
        /// <param name="name">The channel's name</param>
        /// <param name="label">The channel's label</param>
        /// <param name="enabled">The channel's enabled status</param>
        /// <param name="instrument">The channel's instrument</param>
        /// <param name="settings">The settings</param>
        /// <returns>The updated channel (or a newly created channel if it did not exist before)</returns>
        public Channel UpdateChannel(int identifier, string channelType, string name, string label, bool enabled, Instrument instrument, IList<KeyValuePair<string, string>> settings)
        {
            //find the channel
            Channel channel = CurrentSession.Query<Channel>().FirstOrDefault(c => c.Instrument.Id == instrument.Id && c.Identifier == identifier && c.ChannelType == channelType);

            //handle null case
            if (channel == null)
            {
                channel = CreateChannel(identifier, channelType, name, label, enabled, instrument, settings);
            }
            else
            {
                //set the new properties
                channel.Name = name;
                channel.Label = label;
                channel.Enabled = enabled;
                    
                //update the customer override
                channel.Setting = CreateChannelSetting(channel, settings);

                //update the Hash
                channel.Hash = GetHash(channel);

                //update the channel
                CurrentSession.Update(channel);
            }

            //return the channel
            return channel;
        }        
    
        /// <summary>
        /// Update an instrument in the database with the new values
        /// </summary>
        /// <param name="serialNumber">The instrument's serial number</param>
        /// <param name="model">The instrument's model</param>
        /// <param name="productName">The instrument's product name</param>
        /// <param name="location">The instrument's location</param>
        /// <param name="settings">The settings</param>
        /// <param name="status">The status</param>
        /// <returns>The updated instrument (or a newly created instrument if it did not exist before)</returns>
        public Instrument UpdateInstrument(string serialNumber, string model, string productName, int location, IList<KeyValuePair<string, string>> settings, IList<KeyValuePair<string, string>> status)
        {
            //find the instrument
            Instrument instrument = CurrentSession.Query<Instrument>().FirstOrDefault(i => i.SerialNumber == serialNumber);

            //handle null case
            if (instrument == null)
            {
                instrument = CreateInstrument(serialNumber, model, productName, location, settings, status);
            }
            else
            {                
                instrument.Model = model;
                instrument.ProductName = productName;
                                                        
                //update the instrument setting
                instrument.Setting = CreateInstrumentSetting(instrument, settings);

                //update the instrument status
                instrument.Status = CreateInstrumentStatus(instrument, status);

                //update the location
                instrument.Location = location;

                //update the instrument
                CurrentSession.Update(instrument);
            }

            //return the instrument
            return instrument;
        }
        #endregion

        /****************************************
         * Private Methods
         * **************************************/
        #region Private Functions
        /// <summary>
        /// Create setting KeyValues
        /// </summary>
        /// <typeparam name="T"></typeparam>
        /// <param name="settings">The settings as name/value pairs</param>
        /// <returns></returns>
        private IList<T> CreateSettingKeyValues<T>(IList<KeyValuePair<string, string>> settings) where T : ISettingKeyValue, new()
        {
            //make a list for the result
            IList<T> list = new List<T>();

            //combine the values and names into one list            
            var properties = settings.Select(sn => new { Value = sn.Key })
                .Union(settings.Select(sv => new { Value = sv.Value }));

            //get all the properties by matching the name or value
            var propertyDct = properties.GroupJoin(CurrentSession.Query<Data.Property>(),
                                                p => p.Value,
                                                dbProp => dbProp.Value,
                                                (p, pdbProp) => new { p = p, pdbProp = pdbProp })
                                    .SelectMany(a => a.pdbProp.DefaultIfEmpty(),
                                                (a, mp) => new KeyValuePair<string, Property>(a.p.Value, mp))
                                    .ToDictionary(kvp => kvp.Key, kvp => kvp.Value);
            

            //ISSUE: N+1 because of NHibernet non-linq version
            //EntityFramework already fixed this with a single query, NHibernet does not do this yet
            if (properties.Count() > 16)
            {
                //pre-cache it to warm up the session if it is too large
                CurrentSession.Query<Data.Property>().FirstOrDefault(p => p.Value == properties.ToArray()[16].Value);
            }

            //if a property is missing, create it
            foreach (var snp in propertyDct.Where(ap => ap.Value == null).ToArray())
            {
                //create it
                Data.Property property = CreateProperty(snp.Key);

                //add it to the Propertys
                propertyDct[property.Value] = property;
            }

            //loop through the name and values
            foreach (var keyValue in settings)
            {
                //setup the new object
                T keyValueProperty = new T();
                keyValueProperty.Name = CurrentSession.Get<Data.Property>(propertyDct[keyValue.Key].Id);
                keyValueProperty.Value = CurrentSession.Get<Data.Property>(propertyDct[keyValue.Value].Id);

                //add it to the list
                list.Add(keyValueProperty);
            }

            //return the final list
            return list;
        }

        /// <summary>
        /// Return a unique number for a channel type/identifier combination (otherwise there may be conflicts)
        /// </summary>
        /// <param name="identifier">The identifier</param>
        /// <param name="channelType">The type</param>
        /// <returns>A unique number for the identifier/channel type combination</returns>
        private int GetChannelKey(int identifier, string channelType)
        {
            // Analog identifiers are shifted by 1000 so they do not collide with other types on
            // the same identifier. For example, Analog 3 gives 1003 and another type with 3 gives
            // 3. A non-Analog identifier of 1003 would still collide.
            return (channelType == "Analog"
                        ? identifier + 1000
                        : identifier);
        }

        /// <summary>
        /// Build a setting object
        /// </summary>
        /// <param name="settingObject">The setting object to fill in</param>
        /// <param name="settings">The settings to place in the setting object</param>
        /// <returns>The object with the settings matching its properties filled in</returns>
        private T BuildSettingObject<T>(T settingObject, IEnumerable<KeyValuePair<string, string>> settings)
        {
            //serialize the channelSettings
            XDocument serializedSettings = Serialize(settingObject);

            //process the settings
            serializedSettings = ProcessSettings(serializedSettings, settings);

            //Deserialize back to the object type
            return Deserialize<T>(serializedSettings);
        }
        /// <summary>
        /// Process the settings of a serialized object by copying them into the appropriate object (in-place)
        /// </summary>
        /// <param name="serializedObject">The serialized object to modify (in-place)</param>
        /// <param name="settings">The settings to use in modifying the serialized object (in-place)</param>
        /// <returns>The processed serialized object</returns>
        /// <remarks>This is only to be used with simple setting objects and not device settings. (ISettingContainer is used to process device settings)</remarks>
        private XDocument ProcessSettings(XDocument serializedObject, IEnumerable<KeyValuePair<string, string>> settings)
        {
            // Any failure stops processing the remaining settings and returns the document as far
            // as it got.
            try
            {
                //go through key/values
                string strRegex = @"^({0}) - ([a-zA-Z 0-9]+)$";
                // A value shaped like an ISO UTC timestamp, with anything after the Z, is treated
                // as a DateTimeOffset and written as its DateTime and OffsetMinutes child
                // elements.
                Regex regexDate = new Regex("[0-9]+-[0-9]+-[0-9]+T[0-9]+:[0-9]+:[0-9]+\\.?[0-9]*Z.*");
                XAttribute foundXAttr = null;
                foreach (KeyValuePair<string, string> setting in settings)
                {
                    XElement foundXElement = null;

                    //go through xml nodes
                    foreach (XElement xele in serializedObject.Root.Elements())
                    {
                        //check key match
                        if (xele.Name.LocalName.Equals(setting.Key, StringComparison.InvariantCultureIgnoreCase))
                        {
                            //check type
                            Match matchingDate = regexDate.Match(setting.Value);
                            foundXElement = xele;
                            if (!matchingDate.Success)
                            {
                                //simple type, insert directly
                                foundXElement.SetValue(setting.Value);
                            }
                            else
                            {
                                try
                                {
                                    
                                    // Splitting on Z gives the timestamp and the offset text. For
                                    // example, "2000-01-01T00:00:00Z60" becomes DateTime
                                    // "2000-01-01T00:00:00Z" and OffsetMinutes "60". Anything
                                    // other than exactly two parts leaves the element untouched.
                                    string[] localUTCValues = setting.Value.Split('Z');
                                    if (localUTCValues.Length == 2)
                                    {
                                        foundXElement.RemoveNodes();
                                        foundXAttr = foundXElement.Attributes().FirstOrDefault(a => a.IsNamespaceDeclaration);
                                        XNamespace xmlns = (foundXAttr != null) ? foundXElement.GetNamespaceOfPrefix(foundXAttr.Name.LocalName) : foundXElement.GetDefaultNamespace();
                                        foundXElement.Add(new XElement(xmlns + "DateTime", localUTCValues[0] + "Z"));
                                        foundXElement.Add(new XElement(xmlns + "OffsetMinutes", localUTCValues[1]));
                                    }
                                    // This break leaves the element loop as soon as a date setting
                                    // matches, the same as the simple-value path.
                                    break;
                                }
                                catch (Exception)
                                {
                                    //let this exception go because it doesn't really matter at this point, just send inserted localValue as UTC
                                    break;
                                }
                            }
                            break;
                        }
                        else
                        {
                            //check the rest of the nodes if they are a setting (because settings can have many key/values)
                            Regex regex = new Regex(string.Format(strRegex, xele.Name.LocalName), RegexOptions.IgnoreCase);
                            var match = regex.Match(setting.Key);
                            if (match.Success)
                            {
                                var keyValProperty = "KeyValuePair";
                                if (xele.Name.LocalName == "StatusList")
                                {
                                    keyValProperty = "KeyValuePairOfstringboolean";
                                }

                                foundXElement = xele;
                                // New children use the element's own namespace so the
                                // DataContractSerializer still recognises them.
                                foundXAttr = foundXElement.Attributes().FirstOrDefault(a => a.IsNamespaceDeclaration);
                                XNamespace xmlns = (foundXAttr != null) ? foundXElement.GetNamespaceOfPrefix(foundXAttr.Name.LocalName) : foundXElement.GetDefaultNamespace();
                                xele.Add(new XElement(xmlns + keyValProperty,
                                                    new XElement(xmlns + "key", match.Groups[2].Value),
                                                    new XElement(xmlns + "value", setting.Value)));
                            }
                        }
                    }

                    //remove if empty (not nil) if the value is getting set
                    if (foundXElement != null && !string.IsNullOrEmpty(setting.Value))
                    {
                        // The nil attribute is removed only when a value was set, so an element
                        // given no value stays nil on deserialisation.
                        var foundXAttrNil = foundXElement.Attributes().FirstOrDefault(a => a.Name.LocalName == "nil");
                        if (foundXAttrNil != null)
                        {
                            foundXAttrNil.Remove();
                        }
                    }
                }
            }
            catch (Exception)
            {
            }

            //return the modified serialized object
            return serializedObject;
        }


        private IQueryable<Sample> DeviceRecordsQuery(int? location = null, DateTime? startDate = null, DateTime? endDate = null, Data.Instrument instrument = null, DateTime? exactDate = null)
        {
            //create the query
            var query = ((CurrentSession != null) ? CurrentSession.Query<Sample>().Select(s => s) : CurrentStatelessSession.Query<Sample>().Select(s => s));
            // The filters are combined with AND. A null argument means no filter on that field,
            // and startDate and endDate both include their endpoints.
            if (instrument != null)
            {
                query = query.Where(s => s.Instrument.Id == instrument.Id);
            }
            if (location != null)
            {
                query = query.Where(s => s.Location == location.Value);
            }
            if (startDate != null)
            {
                query = query.Where(s => s.RecordedAt >= startDate);
            }
            if (endDate != null)
            {
                query = query.Where(s => s.RecordedAt <= endDate);
            }
            if (exactDate != null)
            {
                query = query.Where(s => s.RecordedAt == exactDate);
            }
            return query.Select(s => s);
        }

        /// <summary>
        /// Serialize the data
        /// </summary>
        /// <typeparam name="T">The type of the data</typeparam>
        /// <param name="data">The data to serialize</param>
        /// <returns>The serialized data</returns>
        private XDocument Serialize<T>(T data)
        {
            try
            {
                //setup a memory stream to do the serialization
                using (MemoryStream memoryStream = new MemoryStream())
                {
                    //serialize it
                    
                    DataContractSerializer serializer = new DataContractSerializer(typeof(T));
                    serializer.WriteObject(memoryStream, data);
                    // The position is reset so XDocument.Load reads from the start of what was
                    // just written.
                    memoryStream.Position = 0;
                    
                    return XDocument.Load(memoryStream);
                }
            }
            catch (Exception)
            {
                // On any serialisation failure this returns null, and ProcessSettings will then
                // fail on the null document and leave it null.
                return null;
            }
        }

        /// <summary>
        /// Deserialize the data
        /// </summary>
        /// <typeparam name="T">The expected return type of the data</typeparam>
        /// <param name="data">The serialized data</param>
        /// <returns>The deserialized data</returns>
        private T Deserialize<T>(XDocument data)
        {
            try
            {
                using (MemoryStream memoryStream = new MemoryStream())
                {
                    //deserialize it
                    DataContractSerializer deserializer = new DataContractSerializer(typeof(T));
                    // Reading goes straight from the XDocument reader, so the memory stream is not
                    // used. Any failure returns default(T), which is null for the setting classes.
                    return (T)deserializer.ReadObject(data.CreateReader());                    
                }
            }
            catch (Exception)
            {
                return default(T);
            }
        }
        #endregion
    }
}
