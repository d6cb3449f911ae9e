/*
 * Keeps one NHibernate session and one transaction per instance as a unit of work over
 * connections, instruments, the data collector and their settings. Each setting set is stored as
 * key/value rows whose name and value both point at shared Property rows, found by their text and
 * created only when missing, plus a hash of those rows. Every query and save goes through
 * CurrentSession, and the changes stay pending until Commit. Dispose rolls back a transaction that
 * is still active and closes the session.
 */
namespace LORLEDOR.Cache.Instrument.Setting
{
    using System;
    using System.Collections.Generic;
    using System.Data;
    using System.Linq;
    using NHibernate.Linq;

    public partial class SettingCache : ISettingCache, IUnitOfWork, IDisposable
    {
        private NHibernate.ISessionFactory sessionFactory;
        /// <summary>
        /// Opened by Initialize. Commit, RollBack, Dispose and DeleteConnection read this field,
        /// and BeginTransaction replaces it.
        /// </summary>
        private NHibernate.ITransaction transaction;
        /// <summary>
        /// Shared by every query and save of this instance. Dispose sets it to null.
        /// </summary>
        private NHibernate.ISession CurrentSession;
        /// <summary>
        /// Lets only one Dispose call run at a time.
        /// </summary>
        private readonly object disposeLock = new object();

        public SettingCache(NHibernate.ISessionFactory factory)
        {
            // Uses ReadCommitted when no isolation level is given.
            this.Initialize(factory, IsolationLevel.ReadCommitted);
        }

        public SettingCache(NHibernate.ISessionFactory factory, IsolationLevel isolationLevel)
        {
            this.Initialize(factory, isolationLevel);
        }

        public void BeginTransaction()
        {
            // Stores a new transaction from the same session in place of the reference held so
            // far.
            this.transaction = this.CurrentSession.BeginTransaction();
        }

        public void Commit()
        {
            // After a Commit or RollBack the transaction is no longer active, so a second Commit
            // throws here.
            if (!this.transaction.IsActive)
            {
                throw new Exception("Error commiting transaction: The transaction was not active.");
            }

            // An exception raised by the commit reaches the caller, so a failed save is not taken
            // for a kept one.
            this.transaction.Commit();
        }

        public Connection CreateConnection(string name, ConnectionType type, DataCollector collector, IList<KeyValuePair<string, string>> settings)
        {
            // CreateConnectionSetting saves the setting and its key/value rows before the
            // connection itself is saved below.
            var connection = new Connection() { Name = name, ConnectionType = type, DataCollector = collector };
            connection.ConnectionSetting = this.CreateConnectionSetting(connection, settings);
            this.CurrentSession.Save(connection);
            return connection;
        }

        public ConnectionSetting CreateConnectionSetting(Connection connection, IList<KeyValuePair<string, string>> settings)
        {
            var connectionSetting = new ConnectionSetting() { Connection = connection };

            // The key/value rows are created and saved with their back reference first, so the
            // hash on the next lines can be computed from them.
            var settingKeyValues = this.CreateSettingKeyValues(connectionSetting, settings);
            connectionSetting.Settings = settingKeyValues;
            // settingKeyValues is an IList, so this call picks the generic GetHash overload and
            // hashes the list itself, not its ToString text.
            connectionSetting.Hash = this.GetHash(settingKeyValues);

            this.CurrentSession.Save(connectionSetting);

            return connectionSetting;
        }

        public ConnectionType CreateConnectionType(string name)
        {
            // Get-or-create by name. An existing ConnectionType with the same name is reused, and
            // SaveOrUpdate then inserts a new one or keeps the existing one in the session.
            var connectionType = this.CurrentSession.Query<ConnectionType>().FirstOrDefault(ct => ct.Name == name);
            if (connectionType == null)
            {
                connectionType = new ConnectionType();
                connectionType.Name = name;
            } 

            this.CurrentSession.SaveOrUpdate(connectionType);
            return connectionType;
        }

        public DataCollector CreateDataCollector(string name)
        {
            // The data collector is treated as a single row. The first row found is renamed
            // whatever its current name, and a new one is created only when the table is empty.
            var collector = this.CurrentSession.Query<DataCollector>().FirstOrDefault();
            if (collector != null)
            {
                collector.Name = name;
            }
            else
            {
                collector = new DataCollector() { Name = name };
            }

            this.CurrentSession.SaveOrUpdate(collector);
            return collector;
        }

        public Instrument CreateInstrument(string location, Connection connection, IList<KeyValuePair<string, string>> settings)
        {
            var instrument = new Instrument() { Connection = connection };

            // Works on a copy, so adding the location below leaves the caller's list unchanged.
            settings = settings.ToList();
            // A missing key yields a default pair whose Value is null, and so does a key with a
            // null value. Example: settings [("Serial Number","A1")] with location "L5" gains
            // ("Location Number","L5").
            if (settings.FirstOrDefault(s => s.Key == "Location Number").Value == null)
                settings.Add(new KeyValuePair<string, string>("Location Number", location));

            instrument.InstrumentSetting = this.CreateInstrumentSetting(instrument, settings);

            this.CurrentSession.Save(instrument);
            return instrument;
        }

        /// <summary>
        /// Creates and saves an <see cref="InstrumentSetting"/> with its list of <see cref="InstrumentSettingKeyValue"/>
        /// </summary>
        /// <param name="instrument">The <see cref="Instrument"/> the setting belongs to</param>
        /// <param name="settings">The settings to be saved as <see cref="InstrumentSettingKeyValue"/></param>
        public InstrumentSetting CreateInstrumentSetting(Instrument instrument, IList<KeyValuePair<string, string>> settings)
        {
            var instrumentSetting = new InstrumentSetting() { Instrument = instrument };

            var settingKeyValues = this.CreateSettingKeyValues(instrumentSetting, settings);
            instrumentSetting.Settings = settingKeyValues;
            instrumentSetting.Hash = this.GetHash(settingKeyValues);

            this.CurrentSession.Save(instrumentSetting);

            return instrumentSetting;
        }

        /// <summary>
        /// Gets or creates a <see cref="Property"/> for the given <see cref="string"/> and saves it to the current active session
        /// </summary>
        /// <param name="value">The <see cref="Property.Value"/> for the <see cref="Property"/></param>
        public Property CreateProperty(string value)
        {
            // Matches on the exact Value text, so the same string reuses one Property row instead
            // of getting a second one.
            var prop = this.CurrentSession.Query<Property>().FirstOrDefault(p => p.Value == value);
            if (prop == null)
            {
                prop = new Property();
                prop.Value = value;
            }
            
            this.CurrentSession.SaveOrUpdate(prop);
            return prop;
        }

        public IList<InstrumentSettingKeyValue> CreateSettingKeyValues(InstrumentSetting instrumentSetting, IList<KeyValuePair<string, string>> settings)
        {
            var settingKeyValues = this.CreateSettingKeyValues<InstrumentSettingKeyValue>(settings);

            foreach (var settingKeyValue in settingKeyValues)
            {
                // Sets the back reference that the owning setting's foreign key is written from,
                // then saves each row on its own.
                settingKeyValue.Setting = instrumentSetting;
                this.CurrentSession.Save(settingKeyValue);
            }

            return settingKeyValues;
        }

        public IList<ConnectionSettingKeyValue> CreateSettingKeyValues(ConnectionSetting connectionSetting, IList<KeyValuePair<string, string>> settings)
        {
            var settingKeyValues = this.CreateSettingKeyValues<ConnectionSettingKeyValue>(settings);

            foreach (var settingKeyValue in settingKeyValues)
            {
                // The ConnectionSetting bag is inverse, so this Setting reference is what links
                // the row to its setting.
                settingKeyValue.Setting = connectionSetting;
                this.CurrentSession.Save(settingKeyValue);
            }

            return settingKeyValues;
        }

        public bool DeleteConnection(IConnection connection)
        {
            // Instruments that use the connection are deleted first, and those deletes are
            // committed before the connection itself is removed.
            var relInst = this.CurrentSession.Query<Instrument>().Where(i => i.Connection.Id == connection.Id).ToArray();
            if (relInst.Length != 0)
            {
                foreach (var instrument in relInst)
                {
                    this.DeleteInstrument(instrument);
                }

                // Commit the deleted instruments and start a new transaction
                this.Commit();
                // The new transaction takes the session's default isolation level, not the one
                // given to the constructor. The connection delete below stays pending until the
                // caller commits.
                this.transaction = this.CurrentSession.BeginTransaction();
            }

            var conn = this.CurrentSession.Query<Connection>().FirstOrDefault(c => c.Id == connection.Id);
            if (conn == null)
            {
                // Returns false here even if related instruments were already deleted and
                // committed above.
                return false;
            }

            this.CurrentSession.Delete(conn);
            return true;
        }


        public bool DeleteInstrument(IInstrument instrument)
        {
            var inst = this.CurrentSession.Query<Instrument>().FirstOrDefault(i => i.Id == instrument.Id);
            if(inst == null)
            {
                // Returns false when no instrument has that Id. Otherwise the delete stays pending
                // until a flush or Commit.
                return false;
            }

            this.CurrentSession.Delete(inst);
            return true;
        }

        public void Dispose()
        {
            lock (this.disposeLock)
            {
                // Each step has its own try, so a failing rollback still lets the session be
                // closed. Exceptions are swallowed.
                try
                {
                    // On a second Dispose the transaction is already null. The exception that
                    // follows is caught, so repeated Dispose calls do no harm.
                    if (this.transaction.IsActive)
                    {
                        this.transaction.Rollback();
                    }

                    this.transaction.Dispose();
                }
                catch (Exception)
                {
                }

                try
                {
                    if (this.CurrentSession != null)
                    {
                        if (this.CurrentSession.IsOpen)
                        {
                            this.CurrentSession.Close();
                        }

                        this.CurrentSession.Dispose();
                    }
                }
                catch (Exception)
                {
                }
                
                // Clearing the fields leaves the instance unusable after Dispose.
                this.sessionFactory = null;
                this.transaction = null;
                this.CurrentSession = null;
            }
        }

        public Guid GetHash<T>(IList<T> data)
        {
            // Passes the list unchanged to Core.Utility.GetGuid.
            return Core.Utility.GetGuid(data);
        }

        public Guid GetHash(object data)
        {
            // Hashes the object's ToString text, so two objects with equal text get the same Guid.
            return Core.Utility.GetGuid(data.ToString());
        }

        public void RollBack()
        {
            // Does nothing when the transaction is no longer active, for example after Commit.
            if (this.transaction.IsActive)
            {
                this.transaction.Rollback();
            }
        }

        public IEnumerable<ConnectionType> SelectConnectionTypes(string name)
        {
            var connectionTypes = this.CurrentSession.Query<ConnectionType>();
            // A null or empty name returns every connection type.
            if (!string.IsNullOrEmpty(name))
            {
                connectionTypes = connectionTypes.Where(ct => ct.Name == name);
            }

            NHibernate.NHibernateUtil.Initialize(connectionTypes);

            return connectionTypes.ToArray();
        }

        public IEnumerable<Connection> SelectConnections(Guid? connectionId = null, string name = null, ConnectionType type = null)
        {
            var connections = this.CurrentSession.Query<Connection>();

            // Returns the query without running it, so name and type are ignored, and the query
            // runs only when the caller enumerates it, which needs the session still open. The
            // other paths return an array.
            if (connectionId != null)
            {
                // ID is unique. Do not go further.
                return connections.Where(c => c.Id == connectionId);
            }

            if (!string.IsNullOrEmpty(name))
            {
                connections = connections.Where(c => c.Name == name);
            }

            if(type != null)
            {
                connections = connections.Where(c => c.ConnectionType.Id == type.Id);
            }

            // Eager fetching
            NHibernate.NHibernateUtil.Initialize(connections);
            return connections.ToArray();
        }

        public DataCollector SelectDataCollector()
        {
            // Returns null when no data collector exists.
            var collector = this.CurrentSession.Query<DataCollector>().FirstOrDefault();
            NHibernate.NHibernateUtil.Initialize(collector);
            return collector;
        }

        public Connection UpdateConnection(Guid id, string name, IList<KeyValuePair<string, string>> settings)
        {
            // Returns null when no connection has that Id, and nothing is changed.
            var conn = this.CurrentSession.Query<Connection>().FirstOrDefault(c => c.Id == id);
            if (conn != null)
            {
                var originalSetting = conn.ConnectionSetting;
                if (originalSetting != null)
                {
                    // Unlinks the old setting from the connection before the old setting and its
                    // key/value rows are deleted.
                    conn.ConnectionSetting = null;                    

                    foreach (var s in originalSetting.Settings)
                    {
                        this.CurrentSession.Delete(s);
                    }

                    this.CurrentSession.Delete(originalSetting);
                }

                conn.Name = name;
                // The replacement setting gets new key/value rows and a hash recomputed from the
                // new settings.
                conn.ConnectionSetting = this.CreateConnectionSetting(conn, settings);

                this.CurrentSession.Update(conn);

                NHibernate.NHibernateUtil.Initialize(conn);
            }

            return conn;
        }

        public Instrument UpdateInstrument(Guid id, string location, Connection connection, IList<KeyValuePair<string, string>> settings)
        {
            var inst = this.CurrentSession.Query<Instrument>().FirstOrDefault(i => i.Id == id);

            if (inst == null)
            {
                // A missing Id creates a new instrument instead. Nothing here gives the new
                // instrument the requested id.
                inst = this.CreateInstrument(location, connection, settings);
            }
            else
            {
                var originalSetting = inst.InstrumentSetting;
                if (originalSetting != null)
                {
                    inst.InstrumentSetting = null;

                    this.CurrentSession.Delete(originalSetting);
                    // Flushes so the delete of the old setting reaches the database before the
                    // replacement setting is created and saved.
                    this.CurrentSession.Flush();
                }

                // Unlike CreateInstrument, this adds to the caller's list itself, so the list must
                // accept Add.
                if (settings.FirstOrDefault(s => s.Key == "Location Number").Value == null)
                    settings.Add(new KeyValuePair<string, string>("Location Number", location));

                inst.InstrumentSetting = this.CreateInstrumentSetting(inst, settings);
                inst.Connection = connection; 

                this.CurrentSession.Update(inst);
            }

            // Eager fetching
            NHibernate.NHibernateUtil.Initialize(inst);
            return inst;
        }

        /// <summary>
        /// Updates the setting of a given <see cref="string"/> name of an <see cref="Instrument"/>, creating the setting if it does not exist
        /// </summary>
        /// <param name="instrumentId">The <see cref="Guid"/> of the <see cref="Instrument"/> to be updated</param>
        /// <param name="settingName">The <see cref="string"/> name of the setting to be updated</param>
        /// <param name="settingValue">The <see cref="string"/> value for the setting</param>
        /// <returns>A <see cref="bool"/> dictating success</returns>
        public bool UpdateInstrumentSetting(Guid instrumentId, string settingName, string settingValue)
        {
            var inst = this.CurrentSession.Query<Instrument>().FirstOrDefault(i => i.Id == instrumentId);
            // Returns false when the instrument or its setting set is missing. Nothing is created
            // in that case.
            if(inst == null || inst.InstrumentSetting == null)
            {
                // If instrument or its setting does not exist, there is no setting to be updated
                return false;
            }

            // Finds the row by the text of its name Property.
            var instSetting = inst.InstrumentSetting.Settings.FirstOrDefault(s => s.Name.Value == settingName);
            if (instSetting == null)
            {
                // If setting does not exist, create it.
                var kvp = new List<KeyValuePair<string, string>>();
                kvp.Add(new KeyValuePair<string, string>(settingName, settingValue));
                // The new row is already saved with settingValue as its value, so the update below
                // assigns the same Property again.
                instSetting = this.CreateSettingKeyValues(inst.InstrumentSetting, kvp).FirstOrDefault();
            }

            var setting = this.UpdateSettingKeyValue(instSetting, settingValue);

            this.CurrentSession.Update(setting);

            return true;
        }

        private IList<T> CreateSettingKeyValues<T>(IList<KeyValuePair<string, string>> settings) where T:ISettingKeyValue, new()
        {
            IList<T> settingKeyValues = new List<T>();
            // Collects each distinct key and value text, since Union removes repeated anonymous
            // values. Each text is matched to an existing Property, or to null if none exists. The
            // join runs in memory over all Property rows. ToDictionary throws if a text is null or
            // if two Property rows share a Value. Example: [("Model Name","X"),("Serial
            // Number","X")] gives three entries: "Model Name", "X" and "Serial Number".
            var properties =
                (from p in settings.Select(sn => new { Value = sn.Key }).Union(settings.Select(sv => new { Value = sv.Value }))
                join dbProp in this.CurrentSession.Query<Property>() on p.Value equals dbProp.Value into pdbProp
                from mp in pdbProp.DefaultIfEmpty()
                select new KeyValuePair<string, Property>(p.Value, mp)).ToDictionary(kvp => kvp.Key, kvp => kvp.Value);

            // ToArray takes a snapshot first, because the loop writes into the dictionary it would
            // otherwise be enumerating.
            foreach (var property in properties.Where(ap => ap.Value == null).ToArray())
            {
                var prop = this.CreateProperty(property.Key);
                // prop.Value equals property.Key, so this fills in the null entry for that text.
                properties[prop.Value] = prop;
            }

            foreach (var setting in settings)
            {
                var settingKeyValue = new T();
                // Rows that share a text also share one Property object. Every lookup succeeds
                // because every key and value text was added above.
                settingKeyValue.Name = properties[setting.Key];
                settingKeyValue.Value = properties[setting.Value];
                settingKeyValues.Add(settingKeyValue);
            }
            return settingKeyValues;
        }

        private void Initialize(NHibernate.ISessionFactory factory, IsolationLevel isolationLevel)
        {
            this.sessionFactory = factory;

            this.CurrentSession = this.sessionFactory.OpenSession();
            // Auto flush sends pending saves before a query when needed, so later lookups in this
            // same transaction see Property and other rows saved earlier.
            this.CurrentSession.FlushMode = NHibernate.FlushMode.Auto;
            // The transaction starts together with the session, so writes can begin as soon as the
            // constructor returns.
            this.transaction = this.CurrentSession.BeginTransaction(isolationLevel);
        }

        private T UpdateSettingKeyValue<T>(T setting, string value) where T : ISettingKeyValue, new()
        {
            // Only the Value Property is replaced. The Name stays as it was, and a missing
            // Property is created through CreateProperty.
            var p = this.CurrentSession.Query<Property>().FirstOrDefault(pr => pr.Value == value);
            if(p == null)
            {
                p = this.CreateProperty(value);
            }

            setting.Value = p;

            return setting;
        }
    }
}
