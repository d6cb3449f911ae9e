/*
 * Maps channel records by code: the value, a quality stored as its enum name, the timestamp and
 * alarm status, required links to a channel and a sample, an optional channel setting, and a bag
 * of faults. The id and the creation and modification columns come from the shared base mapping.
 */
using LORLEDOR.Cache.Instrument;
using LORLEDOR.Core;
using NHibernate.Type;
using System;
using System.Linq.Expressions;

namespace LORLEDOR.Cache.Instrument.Data
{
    public class ChannelRecordMap : EntityMapping<ChannelRecord>, IEntityMap
    {
        public ChannelRecordMap()
        {
            Property(p => p.Value);
            // EnumStringType writes the DataQuality member's name rather than its number, so
            // renaming a member breaks rows already stored.
            Property(p => p.Quality, m => m.Type<EnumStringType<DataQuality>>());
            Property(p => p.RecordedAt);
            Property(p => p.AlarmStatus);

            ManyToOne(p => p.Channel, m =>
            {
                m.ForeignKey("FK_ChannelRecord_ChannelId");
                m.Index("FK_ChannelRecord_ChannelId");
                m.Column("ChannelId");
                m.NotNullable(true);
            });

            ManyToOne(p => p.Sample, m =>
            {
                m.ForeignKey("FK_ChannelRecord_SampleId");
                m.Index("FK_ChannelRecord_SampleId");
                m.Column("SampleId");
                m.NotNullable(true);
            });

            ManyToOne(p => p.ChannelSetting, m =>
            {
                m.ForeignKey("FK_ChannelRecord_ChannelSettingId");
                m.Index("FK_ChannelRecord_ChannelSettingId");
                m.Column("ChannelSettingId");
                // Nullable, unlike the channel and sample links, so a record may exist without a
                // setting.
                m.NotNullable(false);
            });


            Bag(s => s.Faults, cm =>
            {
                cm.Cascade(NHibernate.Mapping.ByCode.Cascade.Persist);
                // Faults write ChannelRecordId through their own mapping, so adding to this bag
                // alone sets no key.
                cm.Inverse(true);
                cm.Key(k =>
                {
                    k.Column("ChannelRecordId");
                    k.OnDelete(NHibernate.Mapping.ByCode.OnDeleteAction.Cascade);
                });
            }, m =>
            {
                m.OneToMany(x => x.Class(typeof(ChannelRecordFault)));
            });
        }

        public bool IsMappingClass
        {
            get { return true; }
        }
    }
}
