/*
 * Maps Instrument's columns and relations. Location and serial number are indexed, and the serial
 * number is also unique. Two inverse one-to-many bags hold channels and samples, keyed by
 * InstrumentId. Optional many-to-one links point to a setting and a status, and saving an
 * instrument cascades a persist to both.
 */
using System;
using System.Linq;
using NHibernate.Mapping.ByCode;
using LORLEDOR.Cache.Instrument;

namespace LORLEDOR.Cache.Instrument.Data
{
    public class InstrumentMap : EntityMapping<Instrument>, IEntityMap
    {
        public InstrumentMap()
            : base()
        {
            Property(p => p.ProductName);
            Property(p => p.Model);
            Property(p => p.Location, m => { m.Index("Idx_Instrument_Location"); });
            Property(p => p.SerialNumber, m => { m.Unique(true); m.Index("Idx_Instrument_SerialNumber"); });

            Bag(s => s.Channels,
                cm =>
                {
                    cm.Cascade(Cascade.Persist);
                    // Inverse makes the Channel side own the InstrumentId column, so a channel is
                    // linked only when its own instrument reference is set, and the bag writes no
                    // key.
                    cm.Inverse(true);
                    // This emits ON DELETE CASCADE on the foreign key, so the database removes an
                    // instrument's channels when the instrument row is deleted.
                    cm.Key(k => { k.Column("InstrumentId"); k.OnDelete(OnDeleteAction.Cascade); });
                },
                m => m.OneToMany(x => x.Class(typeof(Channel))));

            Bag(s => s.Samples,
                cm =>
                {
                    cm.Cascade(Cascade.Persist);
                    cm.Inverse(true);
                    cm.Key(k => { k.Column("InstrumentId"); k.OnDelete(OnDeleteAction.Cascade); });
                },
                m => m.OneToMany(x => x.Class(typeof(Sample))));

            ManyToOne(p => p.Setting, m => { m.ForeignKey("FK_Instrument_InstrumentSettingId"); m.Index("FK_Instrument_InstrumentSettingId"); m.NotNullable(false); m.Cascade(Cascade.Persist); m.Column("InstrumentSettingId"); });
            ManyToOne(p => p.Status, m => { m.ForeignKey("FK_Instrument_InstrumentStatusId"); m.Index("FK_Instrument_InstrumentStatusId"); m.NotNullable(false); m.Cascade(Cascade.Persist); m.Column("InstrumentStatusId"); });
        }

        public bool IsMappingClass { get { return true; } }
    }
}
