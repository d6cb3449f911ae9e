/*
 * Contracts between the instrument data cache and its callers. One factory builds the NHibernate
 * configuration and session factories. The data cache creates, selects and updates instruments,
 * channels and their setting and status snapshots within a unit of work. A second factory hands
 * out data caches.
 */
using System;
using System.Collections.Generic;
using NHibernate;
using LORLEDOR.Cache.Instrument;

namespace LORLEDOR.Cache.Instrument.Data
{
    /// <summary>
    /// Builds the NHibernate configuration and session factories of the instrument data cache.
    /// </summary>
    public interface IDatabaseSessionFactory
    {
        NHibernate.Cfg.Configuration Configuration { get; }
        NHibernate.Cfg.Configuration BuildConfigurationFactory();
        ISessionFactory BuildSessionFactory(bool initializeData);
        ISessionFactory BuildSessionFactory(string databaseProviderName);
    }

    /// <summary>
    /// The writes and look-ups of the instrument data cache that the cache controller uses.
    /// </summary>
    public interface IDataCache : IUnitOfWork, IDisposable
    {
        /// <summary>
        /// Settings come as lists of string pairs rather than dictionaries, so their order is kept
        /// and a name may appear more than once.
        /// </summary>
        ChannelSetting CreateChannelSetting(Channel channel, IList<KeyValuePair<string, string>> settings);
        Channel CreateChannel(int identifier, string channelType, string name, string label, bool enabled, Instrument instrument, IList<KeyValuePair<string, string>> settings);
        Instrument CreateInstrument(string serialNumber, string model, string productName, int location, IList<KeyValuePair<string, string>> settings, IList<KeyValuePair<string, string>> status);
        InstrumentSetting CreateInstrumentSetting(Instrument instrument, IList<KeyValuePair<string, string>> settings);
        InstrumentStatus CreateInstrumentStatus(Instrument instrument, IList<KeyValuePair<string, string>> status);
        Channel SelectChannel(string serialNumber, int identifier, string channelType);
        Instrument SelectInstrument(string serialNumber = null, int? location = null);
        Channel UpdateChannel(int identifier, string channelType, string name, string label, bool enabled, Instrument instrument, IList<KeyValuePair<string, string>> settings);
        Instrument UpdateInstrument(string serialNumber, string model, string productName, int location, IList<KeyValuePair<string, string>> settings, IList<KeyValuePair<string, string>> status);
    }

    /// <summary>
    /// Hands out data caches over one session factory.
    /// </summary>
    public interface IDataCacheFactory
    {
        /// <summary>
        /// A DataCache queries through CurrentSession when one is set and otherwise through
        /// CurrentStatelessSession.
        /// </summary>
        IDataCache CreateDataCache(bool useStateless);
    }
}
