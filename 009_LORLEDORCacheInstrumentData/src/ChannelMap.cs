/*
 * Declares the NHibernate mapping for Channel: scalar columns, indexes on Identifier and
 * ChannelType, a required Hash, the inverse collection of ChannelRecord rows keyed by ChannelId, a
 * required link to Instrument and an optional link to a ChannelSetting.
 */
using System;
using LORLEDOR.Cache.Instrument;
using LORLEDOR.Cache.Instrument.Data;
using NHibernate;
using NHibernate.Criterion;
using NHibernate.Linq;
using NHibernate.Mapping.ByCode;
using NHibernate.Mapping.ByCode.Conformist;

namespace LORLEDOR.Cache.Instrument.Data
{
    public class ChannelMap : EntityMapping<Channel>, IEntityMap
    {
        public ChannelMap()
        {
            Property(p => p.Name);
            Property(p => p.Label);

            Property(p => p.Identifier, m => m.Index("Idx_Channel_Identifier"));
            Property(p => p.ChannelType, m => m.Index("Idx_Channel_ChannelType"));
            Property(p => p.Enabled);
            Property(p => p.Hash, m => m.NotNullable(true));

            // Inverse, so the ChannelId column is written from each ChannelRecord's side; adding a
            // record to this bag alone sets no key.
            Bag(s => s.ChannelRecords,
                cm =>
                {
                    cm.Inverse(true);
                    cm.Key(k => k.Column("ChannelId"));
                },
                m => m.OneToMany(x => x.Class(typeof(ChannelRecord))));

            ManyToOne(o => o.Instrument, m =>
            {
                m.NotNullable(true);
                m.ForeignKey("FK_Channel_Instrument");
                m.Index("FK_Channel_Instrument");
                m.Column("InstrumentId");
            });

            // Setting may be null; Cascade.Persist saves a new setting along with the channel that
            // references it.
            ManyToOne(o => o.Setting, m => {
                m.NotNullable(false);
                m.Cascade(Cascade.Persist);
                m.ForeignKey("FK_Channel_ChannelSetting");
                m.Index("FK_Channel_ChannelSetting");
                m.Column("ChannelSettingId");
            });

        }

        public bool IsMappingClass
        {
            get { return true; }
        }
    }
}
