/*
 * Hands out DataCache objects built on one shared session factory set by Initialize; Initialize
 * must run first, and after Dispose the field is null.
 */
using System;
using LORLEDOR.Core;
using NHibernate;
using NHibernate.Criterion;
using NHibernate.Linq;
using NHibernate.Util;

namespace LORLEDOR.Cache.Instrument.Data
{
    public class DataCacheFactory : IDataCacheFactory, IDisposable
    {
        private ISessionFactory sessionFactory;
        public DataCacheFactory()
        {

        }

        public IDataCache CreateDataCache(bool useStateless)
        {
            return new DataCache(this.sessionFactory, useStateless);
        }

        public void Dispose()
        {
            // Errors from disposing, including a second call when the field is already null, are
            // swallowed.
            try { sessionFactory.Dispose(); } catch { }
            sessionFactory = null;
        }

        public void Initialize(ISessionFactory sessionFactory)
        {
            this.sessionFactory = sessionFactory;
        }
    }
}
