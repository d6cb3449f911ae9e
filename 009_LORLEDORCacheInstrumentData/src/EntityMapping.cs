/*
 * Base mapping shared by the entity maps: lazy proxies, GuidComb ids, and creation and
 * modification columns.
 */
using System;
using NHibernate.Mapping.ByCode.Conformist;
using LORLEDOR.Cache.Instrument;

namespace LORLEDOR.Cache.Instrument.Data
{
    public class EntityMapping<T> : ClassMapping<T> where T : class, IEntity
    {
        public EntityMapping()
        {
            // Inserts skip null columns, but updates write every column.
            DynamicInsert(true);
            DynamicUpdate(false);
            Lazy(true);

            Id(m => m.Id, m => m.Generator(NHibernate.Mapping.ByCode.Generators.GuidComb));
            Property(p => p.CreatedOn);
            Property(p => p.ModifiedOn);
        }
    }
}
