/*
 * Maps a channel setting by code: a required hash, a required channel link, and a bag of key-value
 * entries keyed by ChannelSettingId.
 */
using System;
using System.Linq.Expressions;
using LORLEDOR.Cache.Instrument;

namespace LORLEDOR.Cache.Instrument.Data
{
    public class ChannelSettingMap : EntityMapping<ChannelSetting>, IEntityMap
    {
        public ChannelSettingMap()
        {
            Property(p => p.Hash, m => m.NotNullable(true));

            ManyToOne(p => p.Channel, m =>
            {
                m.ForeignKey("FK_ChannelSetting_ChannelId");
                m.Index("FK_ChannelSetting_ChannelId");
                m.Column("ChannelId");
                m.NotNullable(true);
            });

            Bag(s => s.Settings, cm =>
            {
                cm.Cascade(NHibernate.Mapping.ByCode.Cascade.Persist);
                cm.Inverse(true);
                cm.Key(k =>
                {
                    k.Column("ChannelSettingId");
                    // Schema generation puts ON DELETE CASCADE on the entries' key, so deleting a
                    // setting lets the database remove its entries, while Persist above cascades
                    // only saves.
                    k.OnDelete(NHibernate.Mapping.ByCode.OnDeleteAction.Cascade);
                });
            }, m =>
            {
                m.OneToMany(x => x.Class(typeof(ChannelSettingKeyValue)));
            });
        }

        public bool IsMappingClass
        {
            get { return true; }
        }
    }
}
