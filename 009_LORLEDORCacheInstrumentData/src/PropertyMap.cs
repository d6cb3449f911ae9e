/*
 * Maps Property with a Value column that carries a unique constraint, so no two Property rows can
 * share the same value.
 */
using LORLEDOR.Cache.Instrument;
using NHibernate.Cfg;
using NHibernate.Criterion;
using NHibernate.Linq;
using NHibernate.Mapping.ByCode;
using NHibernate.Mapping.ByCode.Conformist;

namespace LORLEDOR.Cache.Instrument.Data
{
    public class PropertyMap : EntityMapping<Property>, IEntityMap
    {
        public PropertyMap()
        {
            Property(p => p.Value, m=> m.Unique(true));
        }

        public bool IsMappingClass
        {
            get { return true; }
        }
    }
}
