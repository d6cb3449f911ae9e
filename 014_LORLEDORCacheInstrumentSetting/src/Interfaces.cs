/*
 * Declares the setting cache's contracts: a factory that builds the NHibernate configuration and
 * session factories, a cache that creates, selects, updates and deletes connections and
 * instruments as a unit of work, and a factory that hands out caches; all three are disposable.
 */
namespace LORLEDOR.Cache.Instrument.Setting
{
    using System;
    using System.Collections.Generic;
    using NHibernate;

    /// <summary>
    /// Builds the NHibernate configuration and session factories of the setting cache.
    /// </summary>
    public interface IDatabaseSessionFactory : IDisposable
    {
        NHibernate.Cfg.Configuration Configuration { get; }
        NHibernate.Cfg.Configuration BuildConfigurationFactory();
        ISessionFactory BuildSessionFactory(bool initializeData);
        ISessionFactory BuildSessionFactory(string databaseProviderName);
    }

    /// <summary>
    /// The connections, instruments and node name kept for the instrument controller.
    /// </summary>
    public interface ISettingCache : IUnitOfWork, IDisposable
    {
        Connection CreateConnection(string name, ConnectionType type, DataCollector collector, IList<KeyValuePair<string, string>> settings);
        ConnectionType CreateConnectionType(string name);
        DataCollector CreateDataCollector(string name);
        Instrument CreateInstrument(string location, Connection connection, IList<KeyValuePair<string, string>> settings);
        bool DeleteConnection(IConnection connection);
        bool DeleteInstrument(IInstrument instrument);
        IEnumerable<ConnectionType> SelectConnectionTypes(string name);
        IEnumerable<Connection> SelectConnections(Guid? connectionId = null, string name = null, ConnectionType type = null);
        DataCollector SelectDataCollector();
        /// <summary>
        /// Null or empty filters are ignored. An instrument with no setting rows is never returned.
        /// Pairing the product or model filter with any other settings filter returns nothing, so a
        /// search for product "X" at location "5" comes back empty.
        /// </summary>
        IEnumerable<Instrument> SelectInstruments(Guid? instrumentId = null, Guid? connectionId = null, string serialNumber = null, string location = null, string productName = null, string modelName = null);
        Connection UpdateConnection(Guid id, string name, IList<KeyValuePair<string, string>> settings);
        Instrument UpdateInstrument(Guid id, string location, Connection connection, IList<KeyValuePair<string, string>> settings);
        bool UpdateInstrumentSetting(Guid instrumentId, string settingName, string settingValue);
    }

    /// <summary>
    /// Hands out setting caches over one session factory.
    /// </summary>
    public interface ISettingCacheFactory : IDisposable
    {
        /// <summary>
        /// Each call gives a cache that the caller disposes.
        /// </summary>
        ISettingCache CreateSettingCache();
    }
}
