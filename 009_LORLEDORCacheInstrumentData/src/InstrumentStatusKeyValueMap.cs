/*
 * Maps InstrumentStatusKeyValue as a row linking a status to a name and a value, each a required
 * many-to-one with its own foreign key and index.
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
    public class InstrumentStatusKeyValueMap : EntityMapping<InstrumentStatusKeyValue>, IEntityMap
    {
        public InstrumentStatusKeyValueMap()
        {
            // Name and Value cascade Persist, so new name and value objects are saved with the
            // pair; the Status link does not cascade and must already be saved.
            ManyToOne(p => p.Name, m =>
            {
                m.ForeignKey("FK_InstrumentStatusKeyValue_NameId");
                m.Index("FK_InstrumentStatusKeyValue_NameId");
                m.NotNullable(true);
                m.Cascade(Cascade.Persist);
                m.Column("NameId");
            });

            ManyToOne(p => p.Value, m =>
              {
                  m.ForeignKey("FK_InstrumentStatusKeyValue_ValueId");
                  m.Index("FK_InstrumentStatusKeyValue_ValueId");
                  m.NotNullable(true);
                  m.Cascade(Cascade.Persist);
                  m.Column("ValueId");
              });

            // InstrumentStatusId is the same column the InstrumentStatus settings bag uses as its
            // key.
            ManyToOne(p => p.Status, m =>
            {
                m.ForeignKey("FK_InstrumentStatusKeyValue_InstrumentStatusId");
                m.Index("FK_InstrumentStatusKeyValue_InstrumentStatusId");
                m.NotNullable(true);
                m.Column("InstrumentStatusId");
            });
        }

        public bool IsMappingClass
        {
            get { return true; }
        }
    }
}
