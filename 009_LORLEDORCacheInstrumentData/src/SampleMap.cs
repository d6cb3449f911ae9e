/*
 * Maps Sample. Its recorded time and location are indexed and together form a unique key, and its
 * creation time and sample time are plain columns. An inverse bag of channel records is keyed by
 * SampleId. Many-to-one links point to the instrument, which is required, and to the setting and
 * status, which are optional.
 */
using System;
using System.Linq;
using NHibernate.Mapping.ByCode;
using LORLEDOR.Cache.Instrument;

namespace LORLEDOR.Cache.Instrument.Data
{
    public class SampleMap : EntityMapping<Sample>, IEntityMap
    {
        public SampleMap()
            : base()
        {
            // RecordedAt and Location share unique key AK_Sample, so a second sample with the same
            // recorded time and location is rejected. RecordedAt is required.
            Property(s => s.RecordedAt, m => { m.NotNullable(true); m.UniqueKey("AK_Sample"); m.Index("Idx_Sample_RecordedAt"); });
            Property(s => s.Location, m => { m.UniqueKey("AK_Sample"); m.Index("Idx_Sample_Location"); });
            Property(s => s.CreatedOn, m => { m.Index("Idx_Sample_CreatedOn"); });

            Property(s => s.SampleTime);

            Bag(s => s.ChannelRecords,
                cm =>
                {
                    cm.Cascade(Cascade.Persist);
                    cm.Inverse(true);
                    cm.Key(k => { k.Column("SampleId"); k.OnDelete(OnDeleteAction.Cascade); });
                },
                m => m.OneToMany(x => x.Class(typeof(ChannelRecord))));

            // Every sample needs an instrument, and none of these three links cascades a save.
            ManyToOne(o => o.Instrument, m => { m.NotNullable(true); m.ForeignKey("FK_Sample_Instrument"); m.Index("FK_Sample_Instrument"); m.Column("InstrumentId"); });
            ManyToOne(o => o.InstrumentSetting, m => { m.NotNullable(false); m.ForeignKey("FK_Sample_InstrumentSetting"); m.Index("FK_Sample_InstrumentSetting"); m.Column("InstrumentSettingId"); });
            ManyToOne(o => o.InstrumentStatus, m => { m.NotNullable(false); m.ForeignKey("FK_Sample_InstrumentStatus"); m.Index("FK_Sample_InstrumentStatus"); m.Column("InstrumentStatusId"); });
        }
        
        public bool IsMappingClass { get { return true; } }
    }
}
