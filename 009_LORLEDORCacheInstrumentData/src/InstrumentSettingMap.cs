/*
 * Maps an instrument setting the same way a channel setting is mapped, but tied to an instrument:
 * a required hash, a required InstrumentId link, and a bag of key-value entries.
 */
using System;
using System.Linq.Expressions;
using LORLEDOR.Cache.Instrument;

namespace LORLEDOR.Cache.Instrument.Data
{
    public class InstrumentSettingMap : EntityMapping<InstrumentSetting>, IEntityMap
    {
        public InstrumentSettingMap()
        {
            Property(p => p.Hash, m => m.NotNullable(true));

            ManyToOne(p => p.Instrument, m =>
            {
                m.ForeignKey("FK_InstrumentSetting_InstrumentId");
                m.Index("FK_InstrumentSetting_InstrumentId");
                m.NotNullable(true);
                m.Column("InstrumentId");
            });

            Bag(s => s.Settings, cm =>
            {
                cm.Cascade(NHibernate.Mapping.ByCode.Cascade.Persist);
                // Persist carries a save of the setting on to new entries, while Inverse leaves
                // the InstrumentSettingId column to each entry's own mapping.
                cm.Inverse(true);
                cm.Key(k =>
                {
                    k.Column("InstrumentSettingId");
                    k.OnDelete(NHibernate.Mapping.ByCode.OnDeleteAction.Cascade);
                });
            }, m =>
            {
                m.OneToMany(x => x.Class(typeof(InstrumentSettingKeyValue)));
            });
        }

        public bool IsMappingClass
        {
            get { return true; }
        }
    }
}
