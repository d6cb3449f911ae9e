/*
 * Stores instrument device records and their instrument and channel metadata in a database through
 * NHibernate sessions wrapped in DataCache, and periodically deletes records older than a
 * configured age. The constructor reads the cache age and cleanup period, starts the cleanup
 * timer, builds the session factory and loads per-instrument hashes keyed by serial number.
 * RecordDataBatch resolves each record's instrument from those hashes or the database, then either
 * creates it or uses ProcessHashes to write only the settings, status and channels whose hashes
 * changed. The records are then written in a second session. Writes and deletion take RecordLock,
 * and reads and deletion take ReadLock.
 */
using System.Runtime.Serialization;
using System.Xml.Linq;
using LORLEDOR.Core;
using LORLEDOR.DataStructures;
using NHibernate;

namespace LORLEDOR.Cache.Instrument.Data
{
  using System;
  using System.Collections.Generic;
  using System.Data;
  using System.Linq;
  using System.Timers;

  /// <summary>
  /// Database Cache Controller.
  /// </summary>
  public class CacheController : ICacheController, IDisposable
  {
    /// <summary>
    /// Static, so it is shared by every instance. Every read method holds it for the whole query,
    /// and DeleteOldData also holds it, so reads never overlap a deletion.
    /// </summary>
    private static readonly object ReadLock = new object();

    /// <summary>
    /// Static and shared by every instance. It serializes RecordDataBatch and DeleteOldData, and it
    /// covers the reads and writes of instrumentHashes made during a batch. DeleteOldData takes
    /// this lock before ReadLock, so any code that needs both must take them in the same order.
    /// </summary>
    private static readonly object RecordLock = new object();

    /// <summary>
    /// Only serialized ChannelSettings elements with these local names are stored and hashed. A
    /// change to any other element neither changes the channel setting hash nor gets written.
    /// </summary>
    private readonly string[] channelSettingList =
                                  {
                                    "AlarmEnabled", "AlarmThreshold", "ChannelType", "Enabled", "Label", "Name",
                                    "ThresholdHigh", "ThresholdLow", "Units"
                                  };

    /// <summary>
    /// Local names of the serialized DeviceSettings elements that are kept when instrument settings
    /// are stored or hashed. Every other element is ignored.
    /// </summary>
    private readonly string[] instrumentSettingList =
                                  {
                                    "CalibrationDueDate", "FirmwareVersion", "FlowRate",
                                    "HoldTime", "InitialDelay", "Location", "ModbusRegisterMap", "ModelName",
                                    "ProductName", "SampleTime", "SerialNumber", "SlaveAddress"
                                  };

    /// <summary>
    /// Of the serialized DeviceStatus, only the StatusList element is stored and hashed.
    /// </summary>
    private readonly string[] instrumentStatusList = { "StatusList" };

    private readonly List<IDeviceRecord> records = new List<IDeviceRecord>();

    /// <summary>
    ///   Timer for event that removes old entries from database.
    /// </summary>
    protected readonly Timer cleanData = new Timer();

    /// <summary>
    /// Only Dispose takes this lock, so it orders concurrent Dispose calls with each other and
    /// nothing else.
    /// </summary>
    private readonly object disposeLock = new object();

    /// <summary>
    /// Contains a list of pointhashes.  These hashes are for instruments and channels in the cache that 
    /// are used to detect changes to the instrument.  The hashes are loaded during the initialization
    /// of the class.
    /// </summary>
    private IDictionary<string, InstrumentHashes> instrumentHashes;

    /// <summary>
    /// Age beyond which CleanDataEvent deletes records. It defaults to two days.
    /// </summary>
    private TimeSpan cacheDuration;

    /// <summary>
    /// Period of the cleanData timer. It defaults to one hour.
    /// </summary>
    private TimeSpan cleanupInterval;

    /// <summary>
    /// Created on the first serialization of an IDeviceSettings value and reused afterwards. It is
    /// built for the T of that first call, with List&lt;ChannelSettings&gt; and
    /// List&lt;KeyValuePair&lt;string, string&gt;&gt; as known types.
    /// </summary>
    private DataContractSerializer deviceSettingsSerializer;

    /// <summary>
    /// Initializes a new instance of the <see cref="CacheController" /> class. 
    /// </summary>
    /// <param name="configurationProvider">Configuration for Device controllers.</param>
    public CacheController(IConfigurationProvider configurationProvider)
    {
      this.ConfigurationProvider = configurationProvider;

      // Both lookups match the provider's entries by Key and read their Value. A null or
      // unparsable Value falls back to the defaults below.
      var setting = this.ConfigurationProvider.FirstOrDefault(c => c.Key == "Instrument.Data.Cache.Database.CacheDuration");
      var setting2 = this.ConfigurationProvider.FirstOrDefault(c => c.Key == "Instrument.Data.Cache.Database.CleanupInterval");

      // TimeSpan.TryParse takes strings such as "2.00:00:00" (two days) or "01:00:00" (one hour).
      // On failure it writes TimeSpan.Zero into the field, so the default must be assigned
      // explicitly.
      if ((setting.Value == null || !TimeSpan.TryParse(setting.Value, out this.cacheDuration)))
      {
        this.cacheDuration = new TimeSpan(2, 0, 0, 0);
      }

      if ((setting2.Value == null || !TimeSpan.TryParse(setting2.Value, out this.cleanupInterval)))
      {
        // With the one-hour default, the timer Interval becomes 3,600,000 milliseconds.
        this.cleanupInterval = new TimeSpan(1, 0, 0);
      }

      // The timer starts before the session factory is built, but Elapsed first fires only after
      // one full interval.
      this.cleanData.Elapsed += this.CleanDataEvent;
      this.cleanData.Interval = this.cleanupInterval.TotalMilliseconds;
      this.cleanData.Start();

      this.DatabaseFactory = new DatabaseSessionFactory(configurationProvider);
      this.SessionFactory = this.DatabaseFactory.BuildSessionFactory(true);

      using (var dataCache = new DataCache(this.SessionFactory, false))
      {
        // The hashes are loaded once per instance. A null result becomes an empty dictionary, so
        // the later ContainsKey, Add and FirstOrDefault calls have a dictionary to work on.
        this.instrumentHashes = dataCache.SelectAllInstrumentHashes() ?? new Dictionary<string, InstrumentHashes>();
      }
    }

    /// <summary>
    /// Gets or sets ConfigurationProvider.
    /// </summary>
    /// <value> The Configuration provider. </value>
    private IConfigurationProvider ConfigurationProvider { get; set; }

    /// <summary>
    /// Gets or sets DatabaseFactory.
    /// </summary>
    /// <value> The factory. </value>
    private IDatabaseSessionFactory DatabaseFactory { get; set; }

    /// <summary>
    /// Gets or sets the session factory.
    /// </summary>
    /// <value> The session factory. </value>
    private ISessionFactory SessionFactory { get; set; }

    /// <summary>
    /// Deletes old data from cache.
    /// </summary>
    /// <param name="date">
    /// Cutoff date for data.
    /// </param>
    public void DeleteOldData(DateTime date)
    {
      // Holding both locks keeps batch writes and reads from running during the deletion. The
      // deletion is committed in its own ReadCommitted session.
      lock (RecordLock)
      {
        lock (ReadLock)
        {
          using (var dataCache = new DataCache(this.SessionFactory, IsolationLevel.ReadCommitted))
          {
            dataCache.DeleteOldData(date);
            dataCache.Commit();
          }
        }
      }
    }

    /// <summary>
    /// Dispose.
    /// </summary>
    public void Dispose()
    {
      lock (this.disposeLock)
      {
        // The handler is detached and the timer stopped and disposed before the references it
        // depends on are cleared.
        this.cleanData.Elapsed -= this.CleanDataEvent;
        this.cleanData.Stop();
        this.cleanData.Dispose();
        this.ConfigurationProvider = null;
        this.DatabaseFactory = null;
        // Any exception from disposing the session factory is swallowed, so the remaining fields
        // are still cleared. After Dispose the other methods dereference the null SessionFactory
        // and instrumentHashes, so the instance must not be used again.
        try
        {
          this.SessionFactory.Dispose();
        }
        catch
        {
        }

        this.SessionFactory = null;
        this.instrumentHashes = null;
      }
    }

    /// <summary>
    ///   Get list of instruments.
    /// </summary>
    /// <param name="locationNumber">Site location identifier.</param>
    /// <returns>Instrument data for all instruments at site location defined.</returns>
    public IEnumerable<IInstrument> GetInstruments(int locationNumber)
    {
      lock (ReadLock)
      {
        IEnumerable<IInstrument> instruments;

        using (var dataCache = new DataCache(this.SessionFactory, IsolationLevel.ReadCommitted))
        {
          // The first argument of SelectInstruments is passed as null, and only the location is
          // given. The result is returned as DataCache produced it, without copying it into an
          // array.
          instruments = dataCache.SelectInstruments(null, locationNumber);
        }

        return instruments;
      }
    }

    /// <summary>
    /// Get list of device records.
    /// </summary>
    /// <param name="location">Sample site.</param>
    /// <param name="startDate">Starting datestamp for data retrieval.</param>
    /// <param name="endDate">Ending datestamp for data retrieval.</param>
    /// <param name="timeStampDescending">Sort by datestamp descending.</param>
    /// <param name="page">The page number for the data collection.</param>
    /// <param name="pageSize">The page size for the data collection.</param>
    /// <returns>Collection of Records from cache.</returns>
    public IEnumerable<IDeviceRecord> GetRecords(
      int location,
      DateTime? startDate = null,
      DateTime? endDate = null,
      bool timeStampDescending = false,
      int page = 1,
      int pageSize = 100)
    {
      lock (ReadLock)
      {
        IEnumerable<IDeviceRecord> deviceRecords;

        using (var dataCache = new DataCache(this.SessionFactory, IsolationLevel.ReadCommitted))
        {
          deviceRecords = dataCache.SelectDeviceRecords(location, startDate, endDate, timeStampDescending, page, pageSize);
        }

        // ToArray turns the result into an array while ReadLock is still held, after the using
        // block has ended.
        return deviceRecords.ToArray();
      }
    }

    /// <summary>
    ///  Get a Record from cache.
    /// </summary>
    /// <param name="timestamp">
    /// Timestamp of the record to retrieve from database.
    /// </param>
    /// <param name="location">
    /// Sample Location.
    /// </param>
    /// <returns>
    /// Device record.
    /// </returns>
    public IDeviceRecord GetRecord(DateTime timestamp, int location)
    {
      IDeviceRecord record = null;
      lock (ReadLock)
      {
        using (var dataCache = new DataCache(this.SessionFactory, IsolationLevel.ReadCommitted))
        {
          // Returns null when no record matches the timestamp and location. If several match, the
          // first one DataCache returns is used.
          record = dataCache.SelectRecordsByTimestamp(timestamp, location).FirstOrDefault();
        }
      }

      return record;
    }

    /// <summary>
    /// Check if a record exists in cache.
    /// </summary>
    /// <param name="timestamp">
    /// Timestamp of the record to retrieve from database.
    /// </param>
    /// <param name="location">
    /// Sample Location.
    /// </param>
    /// <returns>
    /// True if record exists in cache, otherwise false.
    /// </returns>
    public bool RecordExists(DateTime timestamp, int location)
    {
      var exists = false;
      lock (ReadLock)
      {
        using (var dataCache = new DataCache(this.SessionFactory, IsolationLevel.ReadCommitted))
        {
          // Only the existence check runs in the session, and the flag is returned after the lock
          // is released.
          exists = dataCache.RecordExists(timestamp, location);
        }
      }

      return exists;
    }

    /// <summary>
    /// Get count of records in cache.
    /// </summary>
    /// <param name="location">Sample site.</param>
    /// <param name="startDate">Starting datestamp for data retrieval.</param>
    /// <param name="endDate">Ending datestamp for data retrieval.</param>
    /// <returns>Number of DeviceRecords in the Cache.</returns>
    public int GetRecordsCount(int location, DateTime? startDate = null, DateTime? endDate = null)
    {
      int count;

      lock (ReadLock)
      {
        using (var dataCache = new DataCache(this.SessionFactory, IsolationLevel.ReadCommitted))
        {
          // Null startDate or endDate values are passed to DeviceRecordCount unchanged.
          count = dataCache.DeviceRecordCount(location, startDate, endDate);
        }
      }

      return count;
    }

    /// <summary>
    /// Record a batch of device records to cache. Only allows 1 record per timestamp & location in the 
    /// cache, new records with same timestamps and same location will be ignored.
    /// </summary>
    /// <param name="data">
    /// Batch of records to record to cache.
    /// </param>
    public void RecordDataBatch(object data)
    {
      // Any argument that is not an IEnumerable<IDeviceRecord>, including null, is ignored without
      // writing anything.
      var records = data as IEnumerable<IDeviceRecord>;
      if (records == null)
      {
        return;
      }

      // Each accepted record is paired with its resolved Instrument. The pairs are gathered in the
      // first session and written in the second.
      IList<KeyValuePair<IDeviceRecord, Instrument>> recordUpdates = new List<KeyValuePair<IDeviceRecord, Instrument>>();

      // The whole batch runs under RecordLock. The instrument and channel work and the record
      // inserts therefore cannot interleave with another batch or a deletion.
      lock (RecordLock)
      {
        // This first session handles only instrument, channel, setting and status rows. It is
        // committed before any record is inserted.
        using (var dataCache = new DataCache(this.SessionFactory, false))
        {
          foreach (var record in records)
          {
            Instrument instrument = null;
            // The dictionary is searched linearly with string Equals, which is case-sensitive.
            // When the serial number is absent, the result is the default pair, whose Key is null.
            KeyValuePair<string, InstrumentHashes> cachedEntry = this.instrumentHashes.FirstOrDefault(ih => ih.Key.Equals(record.InstrumentSettings.SerialNumber));

            // Serial numbers that are not cached are queried from the database. A cached entry can
            // still hold a null Instrument, because GetCachedPointHash adds entries without one,
            // and that also leads to the create path below.
            instrument = cachedEntry.Key == null ? dataCache.SelectInstrument(record.InstrumentSettings.SerialNumber) : cachedEntry.Value.Instrument;

            if (instrument == null)
            {
              // CreateOrUpdateInstrument selects the instrument again and creates or updates it
              // together with its channels. It also stores the instrument in the hash entry, so
              // later records with this serial number take the cached path.
              instrument = this.CreateOrUpdateInstrument(record, dataCache);
            }
            else
            {
              // For a known instrument, fresh hashes of the record are compared with the cached
              // ones, and only the parts that differ get new rows.
              this.ProcessHashes(instrument, record, dataCache);
            }

            // Only the first record for each timestamp and location pair in the batch is kept. For
            // example, two records at 10:00 for location 3 yield one insert.
            if (!recordUpdates.Any(p => (p.Key.TimeStamp.Value == record.TimeStamp.Value)
                                        && (p.Key.Location == record.Location)))
            {
              // Records already stored for the same timestamp and location are skipped, so sending
              // the same batch again inserts nothing.
              if (!dataCache.RecordExists(record.TimeStamp.Value.DateTime, record.Location))
              {
                recordUpdates.Add(new KeyValuePair<IDeviceRecord, Instrument>(record, instrument));
              }
            }
          }

          dataCache.Commit();
        }

        // add device records to cache.
        using (var dataCache = new DataCache(this.SessionFactory, true))
        {
          foreach (KeyValuePair<IDeviceRecord, Instrument> record in recordUpdates)
          {
            dataCache.CreateStatelessSample(record.Key, record.Value);
          }

          dataCache.DeviceRecordCount(null, null, null);
          dataCache.Commit();
        }
      }
    }

    private void CleanDataEvent(object sender, ElapsedEventArgs args)
    {
      // The timer is stopped while deleting so that a slow deletion cannot overlap the next tick.
      // The finally block restarts it whether the deletion succeeds or throws.
      this.cleanData.Stop();
      // The cutoff uses local time. With the two-day default, a tick at 12:00 deletes data older
      // than 12:00 two days earlier.
      var date = DateTime.Now.Subtract(this.cacheDuration);
      try
      {
        this.DeleteOldData(date);
      }
      catch (Exception)
      {
        // Exceptions from the deletion are discarded, and the next interval simply tries again.
        return;
      }
      finally
      {
        this.cleanData.Start();
      }
    }

    private Channel CreateOrUpdateChannel(Instrument instrument, IChannelRecord channelRecord, IDataCache dataCache)
    {
      // Makes sure a hash entry exists for the instrument, so the channel hash can be recorded
      // below.
      var cachedHashes = this.GetCachedPointHash(instrument.SerialNumber);

      var channel = dataCache.SelectChannel(instrument.SerialNumber, channelRecord.Id, channelRecord.ChannelType);
      var xmlSettings = this.Serialize<ChannelSettings>(channelRecord.Settings);
      var settingList = this.GetSettingsFromXml(channelSettingList, xmlSettings);

      // A missing channel is created from the record's Settings fields. An existing one is updated
      // using the record's own Id, ChannelType and Label. Both paths receive the filtered, sorted
      // settings list.
      channel = channel == null
                  ? dataCache.CreateChannel(
                               channelRecord.Settings.Id,
                               channelRecord.Settings.ChannelType,
                               channelRecord.Settings.Name,
                               channelRecord.Settings.Label,
                               channelRecord.Settings.Enabled,
                               instrument,
                               settingList)
                  : dataCache.UpdateChannel(
                                            channelRecord.Id,
                                            channelRecord.ChannelType,
                                            channelRecord.Settings.Name,
                                            channelRecord.Label,
                                            channelRecord.Settings.Enabled,
                                            instrument,
                                            settingList);

      // The stored channel's hash is saved under the combined identifier and type key, replacing
      // any earlier value, so ProcessHashes compares against the latest stored state.
      if (!cachedHashes.Channels.ContainsKey(GetChannelKey(channel.Identifier, channel.ChannelType)))
      {
        cachedHashes.Channels.Add(GetChannelKey(channel.Identifier, channel.ChannelType), channel.Hash);
      }
      else
      {
        cachedHashes.Channels[GetChannelKey(channel.Identifier, channel.ChannelType)] = channel.Hash;  
      }

      return channel;
    }

    private IList<Channel> CreateOrUpdateChannels(Instrument instrument, IDeviceRecord currentRecord, IDataCache dataCache)
    {
      var channels = instrument.Channels ?? new List<Channel>();
      var channelList = currentRecord.Channels;

      // When the instrument already has at least as many channels as the record, the list is
      // returned unchanged without any database work. For example, 4 stored and 4 in the record do
      // nothing, while 3 stored and 4 in the record create only the missing channel.
      if (channels.Any() && channels.Count() >= channelList.Count())
      {
        return channels;
      }

      // Only record channels whose Id and ChannelType match no existing channel are created.
      // ToArray fixes this set before the loop adds to channels.
      foreach (var newChannel in
        channelList.Where(cr => !channels.Any(c => c.Identifier == cr.Id && c.ChannelType == cr.ChannelType)).ToArray())
      {
        channels.Add(this.CreateOrUpdateChannel(instrument, newChannel, dataCache));
      }

      return channels;
    }

    private Instrument CreateOrUpdateInstrument(IDeviceRecord record, IDataCache dataCache)
    {
      // Makes sure the instrument has a hash entry. Its InstrumentSetting hash stays unset here
      // and is seeded from instrument.Setting the first time ProcessHashes sees the instrument.
      var cachedHashes = this.GetCachedPointHash(record.InstrumentSettings.SerialNumber);

      var updatedInstrument = dataCache.SelectInstrument(record.InstrumentSettings.SerialNumber);
      var xmlSettings = this.Serialize<DeviceSettings>(record.InstrumentSettings);
      // The settings are filtered to instrumentSettingList and sorted before being stored.
      var newXmlSettings = this.GetSettingsFromXml(instrumentSettingList, xmlSettings);
      // The status is stored as its StatusList entries, the same way UpdateInstrumentStatus stores
      // later ones.
      var xmlStatus = this.Serialize<DeviceStatus>(record.InstrumentStatus);
      var newXmlStatus = this.GetSettingsFromXml(instrumentStatusList, xmlStatus);
      // Creates the instrument when the database has none with this serial number, and otherwise
      // updates it, using the same fields and lists in both cases.
      updatedInstrument = updatedInstrument == null
                            ? dataCache.CreateInstrument(
                                                record.InstrumentSettings.SerialNumber,
                                                record.InstrumentSettings.ModelName,
                                                record.InstrumentSettings.ProductName,
                                                record.InstrumentSettings.Location,
                                                 newXmlSettings,
                                                 newXmlStatus)
                            : dataCache.UpdateInstrument(
                                                record.InstrumentSettings.SerialNumber,
                                                record.InstrumentSettings.ModelName,
                                                record.InstrumentSettings.ProductName,
                                                record.InstrumentSettings.Location,
                                                newXmlSettings,
                                                newXmlStatus);
      cachedHashes.Instrument = updatedInstrument;
      // Channels are created after the instrument, because CreateOrUpdateChannel passes the
      // instrument object on to the channel rows.
      updatedInstrument.Channels = this.CreateOrUpdateChannels(updatedInstrument, record, dataCache);

      return updatedInstrument;
    }

    private InstrumentHashes GetCachedPointHash(string serialNumber)
    {
      // Adds an empty entry on first use. A null InstrumentSetting in that entry tells
      // ProcessHashes that no hash has been loaded yet.
      if (!this.instrumentHashes.ContainsKey(serialNumber))
      {
        this.instrumentHashes.Add(serialNumber, new InstrumentHashes
        {
          InstrumentSetting = null,
          Channels = new Dictionary<int, Guid>(),
          ChannelSettings = new Dictionary<int, Guid>()
        });
      }

      return this.instrumentHashes[serialNumber];
    }

    /// <summary>
    /// Builds the key as identifier + 1000 × the enum value of the ChannelType member whose name
    /// equals channelType (case-sensitive). For example, identifier 5 with a member whose value is
    /// 2 gives 2005. An unmatched name returns the identifier unchanged. Keys are decoded with %
    /// 1000 and GetChannelTypeFromKey, so they only round-trip for identifiers from 0 to 999.
    /// </summary>
    private int GetChannelKey(int identifier, string channelType)
    {
      foreach (var t in Enum.GetValues(typeof(ChannelType)))
      {
        if(channelType.Equals(t.ToString()))
        {
          return identifier + (1000  * (int)t);
        }
      }

      return identifier;
    }

    /// <summary>
    /// Returns the name of the member whose value v satisfies v × 1000 ≤ channelKey &lt; (v + 1) ×
    /// 1000. For example, 2005 maps to the member with value 2. A key in no member's range yields
    /// "Particle".
    /// </summary>
    private string GetChannelTypeFromKey(int channelKey)
    {

      foreach (var ct in Enum.GetValues(typeof(ChannelType)))
      {
        if ((channelKey >= (int)ct * 1000) && (channelKey < ((int)ct + 1) * 1000))
        {
          return ct.ToString();
        }
      }

      return "Particle";
    }

    /// <summary>
    /// Computes hashes of the incoming record only, without reading or writing the database or
    /// instrumentHashes. Each set of settings is filtered and sorted first, so the same values
    /// always give the same Guid.
    /// </summary>
    private InstrumentHashes GetPointHash(IDeviceRecord record)
    {
      var hashes = new InstrumentHashes { Channels = new Dictionary<int, Guid>(), ChannelSettings = new Dictionary<int, Guid>() };
      var xmlSettings = this.Serialize<DeviceSettings>(record.InstrumentSettings);
      var instrumentSettingsKeyValuePairs = this.GetSettingKeyValuesFromXml<InstrumentSettingKeyValue>(this.instrumentSettingList, xmlSettings);
      hashes.InstrumentSetting = Utility.GetGuid(instrumentSettingsKeyValuePairs);

      xmlSettings = this.Serialize<DeviceStatus>(record.InstrumentStatus);
      var instrumentStatusKeyValuePairs = this.GetSettingKeyValuesFromXml<InstrumentStatusKeyValue>(this.instrumentStatusList, xmlSettings);
      hashes.InstrumentStatus = Utility.GetGuid(instrumentStatusKeyValuePairs);

      for (var i = 0; i < record.Channels.Count(); i++)
      {
        var channelSettings = record.Channels[i].Settings;
        // The channel hash covers only Name, Label, Identifier, ChannelType and Enabled, through
        // Channel.ToString(). Settings are hashed separately below.
        var channel = new Channel
                        {
                          Name = channelSettings.Name,
                          Label = channelSettings.Label,
                          Identifier = channelSettings.Id,
                          ChannelType = channelSettings.ChannelType,
                          Enabled = channelSettings.Enabled
                        };

        // Dictionary.Add throws ArgumentException if two channels in one record produce the same
        // combined key.
        hashes.Channels.Add(this.GetChannelKey(channelSettings.Id, channelSettings.ChannelType), Utility.GetGuid(channel.ToString()));
        xmlSettings = this.Serialize<ChannelSettings>(channelSettings);
        var channelSettingsKeyValuePairs =
          this.GetSettingKeyValuesFromXml<ChannelSettingKeyValue>(this.channelSettingList, xmlSettings);

        hashes.ChannelSettings.Add(
          this.GetChannelKey(channelSettings.Id, channelSettings.ChannelType),
          Utility.GetGuid(channelSettingsKeyValuePairs));
      }

      return hashes;
    }

    /// <summary>
    /// Returns null when the document has no root element. A null fieldList keeps every child of
    /// the root.
    /// </summary>
    private IList<T> GetSettingKeyValuesFromXml<T>(IEnumerable<string> fieldList, XDocument xmlSettings) where T : ISettingKeyValue, new()
    {
      var root = xmlSettings.Root;

      if (root == null)
      {
        return null;
      }

      IList<T> result = new List<T>();
      IEnumerable<XElement> keyValuePairs = root.Elements();

      if (fieldList != null)
      {
        keyValuePairs = keyValuePairs.Where(e => fieldList.Contains(e.Name.LocalName.ToString()));
      }

      // Sorting by element name and then by value gives the same order whatever order the
      // serializer used, which keeps the hashes stable.
      keyValuePairs = keyValuePairs.OrderBy(e => e.Name.LocalName.ToString()).ThenBy(e => e.Value);

      foreach (var setting in keyValuePairs)
      {
        // An element holding serialized KeyValuePair children becomes one entry per pair, named
        // "element - key". A pair without a key element is skipped, and one without a value
        // element gets an empty string.
        if (setting.Elements().Any(e => e.Name.LocalName.Contains("KeyValuePair")))
        {
          foreach (var keyValuePair in setting.Elements().Where(e => e.Name.LocalName.Contains("KeyValuePair")))
          {
            var key = keyValuePair.Elements().FirstOrDefault(e => e.Name.LocalName.Equals("key", StringComparison.InvariantCultureIgnoreCase));
            var value = keyValuePair.Elements().FirstOrDefault(e => e.Name.LocalName.Equals("value", StringComparison.InvariantCultureIgnoreCase));
            if (key == null)
            {
              continue;
            }

            var keyProperty = new Property { Value = string.Format("{0} - {1}", setting.Name.LocalName, key.Value) };
            var valueProperty = new Property { Value = value == null ? string.Empty : value.Value };

            var element = new T
                            {
                              Name = keyProperty,
                              Value = valueProperty
                            };

            result.Add(element);
          }
        }
        else
        {
          var nameProperty = new Property { Value = setting.Name.LocalName };
          // A plain element's Value is the concatenated text of all its descendants.
          var valueProperty = new Property { Value = setting.Value };

          var element = new T
          {
            Name = nameProperty,
            Value = valueProperty
          };

          result.Add(element);
        }
      }

      return result;
    }

    /// <summary>
    /// Does the same filtering, sorting and KeyValuePair expansion as GetSettingKeyValuesFromXml
    /// but returns plain string pairs. These lists are the ones handed to DataCache for storage.
    /// </summary>
    private IList<KeyValuePair<string, string>> GetSettingsFromXml(IEnumerable<string> fieldList, XDocument xmlSettings)
    {
      var root = xmlSettings.Root;

      if (root == null)
      {
        return null;
      }

      var keyValuePairs = root.Elements();

      if (fieldList != null)
      {
        keyValuePairs = keyValuePairs.Where(e => fieldList.Contains(e.Name.LocalName.ToString()));
      }

      IList<KeyValuePair<string, string>> result = new List<KeyValuePair<string, string>>();

      keyValuePairs = keyValuePairs.OrderBy(e => e.Name.LocalName.ToString()).ThenBy(e => e.Value);

      foreach (var setting in keyValuePairs)
      {
        if (setting.Elements().Any(e => e.Name.LocalName.Contains("KeyValuePair")))
        {
          foreach (var keyValuePair in setting.Elements().Where(e => e.Name.LocalName.Contains("KeyValuePair")))
          {
            var key = keyValuePair.Elements().FirstOrDefault(e => e.Name.LocalName.Equals("key", StringComparison.InvariantCultureIgnoreCase));
            var value = keyValuePair.Elements().FirstOrDefault(e => e.Name.LocalName.Equals("value", StringComparison.InvariantCultureIgnoreCase));
            if (key == null)
            {
              continue;
            }

            result.Add(new KeyValuePair<string, string>(string.Format("{0} - {1}", setting.Name.LocalName, key.Value), value == null ? string.Empty : value.Value));
          }
        }
        else
        {
          result.Add(new KeyValuePair<string, string>(setting.Name.LocalName, setting.Value));
        }
      }

      return result;
    }

    private void ProcessHashes(Instrument instrument, IDeviceRecord record, IDataCache dataCache)
    {
      // Fresh hashes from the record are compared against the cached hashes, and each difference
      // writes only the part that changed.
      var instrumentHash = this.GetPointHash(record);
      var cachedHashes = this.GetCachedPointHash(instrument.SerialNumber);   

      // On the first visit to a cached instrument, the entry is seeded with the stored setting's
      // hash, so unchanged settings are not written again.
      if (cachedHashes.InstrumentSetting == null)
      {
        cachedHashes.Instrument = instrument;
        cachedHashes.InstrumentSetting = instrument.Setting.Hash;
      }

      // A new setting row is written when either hash is missing or the two Guid values differ.
      if ((instrumentHash.InstrumentSetting == null) || (cachedHashes.InstrumentSetting == null) || (cachedHashes.InstrumentSetting.Value != instrumentHash.InstrumentSetting.Value))
      {
        instrument.Setting = this.UpdateInstrumentSettings(instrument, record, dataCache);
      }

      // Status follows the same rule. Because the status hash is not seeded from the instrument
      // here, an entry without one always gets a new status row on its first visit.
      if ((instrumentHash.InstrumentStatus == null) || (cachedHashes.InstrumentStatus == null) || (cachedHashes.InstrumentStatus.Value != instrumentHash.InstrumentStatus.Value))
      {
        instrument.Status = this.UpdateInstrumentStatus(instrument, record, dataCache);
      }

      // For a channel key the cache does not know yet, the channel is created when the instrument
      // lacks it. When the instrument has it, its stored hash is cached so it can be compared
      // below.
      foreach (var channelHash in instrumentHash.Channels)
      {
        if (!cachedHashes.Channels.ContainsKey(channelHash.Key))
        {
          var channel = instrument.Channels.FirstOrDefault(c => c.Identifier == (channelHash.Key % 1000) && c.ChannelType == this.GetChannelTypeFromKey(channelHash.Key));
          if(channel == null)
          {
            channel = this.CreateOrUpdateChannel(
              instrument,
              record.Channels.FirstOrDefault(
                c => c.Id == (channelHash.Key % 1000) && c.ChannelType == this.GetChannelTypeFromKey(channelHash.Key)),
              dataCache);
            instrument.Channels.Add(channel);
          }
          else
          {
            cachedHashes.Channels.Add(this.GetChannelKey(channel.Identifier, channel.ChannelType), channel.Hash);
          }   
        }

        // A differing hash replaces the instrument's channel object with the result of
        // CreateOrUpdateChannel, which also stores the new hash.
        if (cachedHashes.Channels[channelHash.Key] != channelHash.Value)
        {
          var channelNumber = channelHash.Key % 1000;
          var channelType = this.GetChannelTypeFromKey(channelHash.Key);
          var originalchannel = instrument.Channels.FirstOrDefault(c => (c.Identifier == channelNumber) && (c.ChannelType == channelType));

          if (originalchannel != null)
          {
            instrument.Channels.Remove(originalchannel);
          }

          instrument.Channels.Add(
            this.CreateOrUpdateChannel(
              instrument,
              record.Channels.FirstOrDefault(c => c.Id == (channelHash.Key % 1000) && c.ChannelType == this.GetChannelTypeFromKey(channelHash.Key)),
              dataCache));
        }
      }

      // Channel settings follow the same pattern: an unknown key is either filled in with a new
      // setting row or seeded from the stored setting, and a differing hash writes a new setting
      // row.
      foreach (var channelSettingHash in instrumentHash.ChannelSettings)
      {
        if(!cachedHashes.ChannelSettings.ContainsKey(channelSettingHash.Key))
        {
          var channel= instrument.Channels.FirstOrDefault(c => c.Identifier == (channelSettingHash.Key % 1000) && c.ChannelType == this.GetChannelTypeFromKey(channelSettingHash.Key));
          var channelSetting = channel.Setting;  
          
          if(channelSetting == null)
          {
            channelSetting= this.UpdateChannelSettings(
              channel,
              record.Channels.FirstOrDefault(
                c => c.Id == (channelSettingHash.Key % 1000) && c.ChannelType == this.GetChannelTypeFromKey(channelSettingHash.Key)),
              instrument.Setting,
              instrument.Status,
              dataCache);
          channel.Setting = channelSetting;
          }
          else
          {
            cachedHashes.ChannelSettings.Add(this.GetChannelKey(channel.Identifier, channel.ChannelType), channelSetting.Hash);
          }        
        }

        // A new setting row is written only when the channel can be found on the instrument.
        if (cachedHashes.ChannelSettings[channelSettingHash.Key] != channelSettingHash.Value)
        {
          var channel = instrument.Channels.FirstOrDefault(c => c.Identifier == (channelSettingHash.Key % 1000) && c.ChannelType == this.GetChannelTypeFromKey(channelSettingHash.Key));
          if (channel != null)
          {
            channel.Setting = this.UpdateChannelSettings(
              channel,
              record.Channels.FirstOrDefault(
                c => c.Id == (channelSettingHash.Key % 1000) && c.ChannelType == this.GetChannelTypeFromKey(channelSettingHash.Key)),
              instrument.Setting,
              instrument.Status,
              dataCache);
          }
        }
      }
    }

    /// <summary>
    /// Writes the object with DataContractSerializer into memory and parses it into an XDocument.
    /// Any exception during serialization or parsing yields null.
    /// </summary>
    private XDocument Serialize<T>(object data)
    {
      try
      {
        using (var ms = new System.IO.MemoryStream())
        {
          if (data is IDeviceSettings)
          {
            if (deviceSettingsSerializer == null)
              deviceSettingsSerializer = new DataContractSerializer(typeof(T), new[] { typeof(List<ChannelSettings>), typeof(List<KeyValuePair<string, string>>) });
            deviceSettingsSerializer.WriteObject(ms, data);
          }
          else
          {
            var serializer = new DataContractSerializer(typeof (T));
            serializer.WriteObject(ms, data);
          }
          
          // The stream must be rewound, or XDocument.Load would start reading at the end of the
          // written data.
          ms.Position = 0;

          return XDocument.Load(ms);
        }
      }
      catch (Exception)
      {
        return null;
      }
    }

    private ChannelSetting UpdateChannelSettings(Channel channel, IChannelRecord record, InstrumentSetting instrumentSetting, InstrumentStatus instrumentStatus, IDataCache dataCache)
    {
      var cachedHashes = this.GetCachedPointHash(channel.Instrument.SerialNumber);
      var xmlSettings = this.Serialize<ChannelSettings>(record.Settings);
      var newXmlSettings = this.GetSettingsFromXml(channelSettingList, xmlSettings);
      // A new channel setting row is always created, not updated in place, and its hash then
      // replaces the cached one under the combined key.
      var newInstrumentSettings = dataCache.CreateChannelSetting(
        channel,
        newXmlSettings);

      if (!cachedHashes.ChannelSettings.ContainsKey(GetChannelKey(channel.Identifier, channel.ChannelType)))
      {
        cachedHashes.ChannelSettings.Add(GetChannelKey(channel.Identifier, channel.ChannelType), newInstrumentSettings.Hash);
      }
      else
      {
        cachedHashes.ChannelSettings[GetChannelKey(channel.Identifier, channel.ChannelType)] = newInstrumentSettings.Hash;  
      }
      
      return newInstrumentSettings;
    }

    private InstrumentSetting UpdateInstrumentSettings(Instrument instrument, IDeviceRecord record, IDataCache dataCache)
    {
      var cachedHashes = this.GetCachedPointHash(instrument.SerialNumber);
      var xmlSettings = this.Serialize<DeviceSettings>(record.InstrumentSettings);
      var newXmlSettings = this.GetSettingsFromXml(instrumentSettingList, xmlSettings);
      // A new instrument setting row is created and its hash cached, so the next identical record
      // matches the check in ProcessHashes and writes nothing.
      var newInstrumentSettings = dataCache.CreateInstrumentSetting(instrument, newXmlSettings);
      cachedHashes.InstrumentSetting = newInstrumentSettings.Hash;

      return newInstrumentSettings;
    }

    private InstrumentStatus UpdateInstrumentStatus(Instrument instrument, IDeviceRecord record, IDataCache dataCache)
    {
      var cachedHashes = this.GetCachedPointHash(instrument.SerialNumber);
      var xmlStatus = this.Serialize<DeviceStatus>(record.InstrumentStatus);
      var newXmlStatus = this.GetSettingsFromXml(instrumentStatusList, xmlStatus);
      // A new status row is created from the StatusList entries, and its hash becomes the cached
      // status hash used for the next comparison.
      var newInstrumentStatus = dataCache.CreateInstrumentStatus(instrument, newXmlStatus);
      cachedHashes.InstrumentStatus = newInstrumentStatus.Hash;

      return newInstrumentStatus;
    }
  }
}
