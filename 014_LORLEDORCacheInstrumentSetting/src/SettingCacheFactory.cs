/*
 * Holds the session factory passed to Initialize and hands it to each SettingCache it creates, so
 * Initialize must run before CreateSettingCache, or the cache gets null.
 */
using NHibernate;

namespace LORLEDOR.Cache.Instrument.Setting
{
    public class SettingCacheFactory : ISettingCacheFactory
    {
        private ISessionFactory sessionFactory;

        public SettingCacheFactory()
        {

        }

        public ISettingCache CreateSettingCache()
        {
            return new SettingCache(sessionFactory);
        }

        public void Dispose()
        {
            sessionFactory = null;
        }

        public void Initialize(ISessionFactory sessionFactory)
        {
            this.sessionFactory = sessionFactory;
        }
    }
}
