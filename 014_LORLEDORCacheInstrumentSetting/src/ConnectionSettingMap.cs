/*
 * Maps the ConnectionSetting entity with NHibernate mapping-by-code. It has a required Hash
 * column, a required many-to-one link to its Connection through the ConnectionId column, and an
 * inverse bag of ConnectionSettingKeyValue rows joined on ConnectionSettingId. IsMappingClass
 * always returns true.
 */
namespace LORLEDOR.Cache.Instrument.Setting
{
    using System;

    public class ConnectionSettingMap : EntityMapping<ConnectionSetting>, IEntityMap
    {
        public ConnectionSettingMap()
        {
            this.Property(p => p.Hash,
                m =>
                {
                    m.NotNullable(true);
                });

            this.ManyToOne(p => p.Connection,
                m =>
                {
                    m.ForeignKey("FK_ConnectionSetting_ConnectionId");
                    m.Column("ConnectionId");
                    // Persist cascade makes persisting a ConnectionSetting also persist a
                    // Connection it points to that is not yet saved.
                    m.Cascade(NHibernate.Mapping.ByCode.Cascade.Persist);
                    m.NotNullable(true);
                });

            this.Bag(s => s.Settings,
            cm =>
            {
                // NoLazy loads Settings together with the ConnectionSetting that owns it.
                cm.Lazy(NHibernate.Mapping.ByCode.CollectionLazy.NoLazy);
                cm.Cascade(NHibernate.Mapping.ByCode.Cascade.All | NHibernate.Mapping.ByCode.Cascade.DeleteOrphans);
                // Inverse means this bag never writes ConnectionSettingId itself, so each
                // key/value row must carry its own Setting reference, as
                // SettingCache.CreateSettingKeyValues sets it.
                cm.Inverse(true);
                cm.Key(a =>
                {
                    a.Column("ConnectionSettingId");
                    // Declares the key with database-side on-delete cascade, so deleting a
                    // ConnectionSetting row can remove its key/value rows in the database as well
                    // as through the session cascade.
                    a.OnDelete(NHibernate.Mapping.ByCode.OnDeleteAction.Cascade);
                });
            },
            m =>
            {
                m.OneToMany(x =>
                    {
                        x.Class(typeof(ConnectionSettingKeyValue));
                    });
            });
        }

        public bool IsMappingClass
        {
            get { return true; }
        }
    }
}
