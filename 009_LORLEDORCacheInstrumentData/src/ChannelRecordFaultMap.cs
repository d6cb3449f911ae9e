/*
 * Maps ChannelRecordFault: an optional Description, a required Value row in ValueId and a required
 * ChannelRecord in ChannelRecordId, each with its own foreign key and index.
 */
using System;
using LORLEDOR.Cache.Instrument;
using NHibernate.Cfg;
using NHibernate.Criterion;
using NHibernate.Linq;
using NHibernate.Mapping.ByCode;
using NHibernate.Mapping.ByCode.Conformist;

namespace LORLEDOR.Cache.Instrument.Data
{
    public class ChannelRecordFaultMap : EntityMapping<ChannelRecordFault>, IEntityMap
    {
        public ChannelRecordFaultMap()
        {
            Property(p => p.Description, m => m.NotNullable(false));


              // Cascade.Persist means a new Value object is saved with the fault; the
              // ChannelRecord link has no cascade, so that record must already be persisted.
              ManyToOne(p => p.Value, m =>
              {
                  m.ForeignKey("FK_ChannelRecordFaultMap_ValueId");
                  m.Index("FK_ChannelRecordFaultMap_ValueId");
                  m.NotNullable(true);
                  m.Cascade(Cascade.Persist);
                  m.Column("ValueId");
              });

              ManyToOne(p => p.ChannelRecord, m =>
              {
                  m.ForeignKey("FK_ChannelRecordFaultMap_ChannelRecordId");
                  m.Index("FK_ChannelRecordFaultMap_ChannelRecordId");
                  m.NotNullable(true);
                  m.Column("ChannelRecordId");
              });
        }

        public bool IsMappingClass
        {
            get { return true; }
        }
    }
}
