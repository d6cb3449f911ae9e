/*
 * Maps InstrumentStatus with a required Hash, a required Instrument and the bag of
 * InstrumentStatusKeyValue settings keyed by InstrumentStatusId.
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
    public class InstrumentStatusMap : EntityMapping<InstrumentStatus>, IEntityMap
    {
        public InstrumentStatusMap()
        {
            Property(p => p.Hash, m=> m.NotNullable(true));
            ManyToOne(p => p.Instrument, m =>
            {
                m.ForeignKey("FK_InstrumentStatus_InstrumentId");
                m.Index("FK_InstrumentStatus_InstrumentId");
                m.Column("InstrumentId");
                m.NotNullable(true);
            });

            // Inverse, so each key-value row writes InstrumentStatusId itself; Persist cascades
            // new settings when the status is saved, and OnDelete Cascade makes the database
            // delete a status's settings when the status row is deleted.
            Bag(s => s.Settings,
                  cm =>
                  {
                      cm.Cascade(Cascade.Persist);
                      cm.Inverse(true);
                      cm.Key(k =>
                        {
                            k.Column("InstrumentStatusId");
                            k.OnDelete(OnDeleteAction.Cascade);
                        });
                  },
                  m => m.OneToMany(x => x.Class(typeof(InstrumentStatusKeyValue))));
        }

        public bool IsMappingClass
        {
            get { return true; }
        }
    }
}
