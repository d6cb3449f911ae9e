/*
 * Maps an instrument setting and its key/values for the setting cache, on top of the Guid comb key
 * and timestamps from EntityMapping. A setting row holds a required Hash and a unique
 * InstrumentId, and it owns its entries: they load eagerly with it and are saved and deleted
 * through it. Each entry finds its setting through InstrumentSettingId, and its name and value
 * through eagerly loaded Property rows.
 */
namespace LORLEDOR.Cache.Instrument.Setting
{
    using System;

    /// <summary>
    /// Maps the setting of an instrument; the Instrument's one-to-one refers to it through its
    /// Instrument column.
    /// </summary>
    public class InstrumentSettingMap : EntityMapping<InstrumentSetting>, IEntityMap
    {
        public InstrumentSettingMap()
        {
            this.Property(p => p.Hash,
                m =>
                {
                    m.NotNullable(true);
                });

            this.ManyToOne(p => p.Instrument,
                m =>
                {
                    m.ForeignKey("FK_InstrumentSetting_InstrumentId");
                    m.Column("InstrumentId");
                    // Unique makes this many-to-one act as a one-to-one, allowing at most one
                    // setting row per instrument; Persist saves a new Instrument along with its
                    // setting.
                    m.Unique(true);
                    m.Cascade(NHibernate.Mapping.ByCode.Cascade.Persist);
                    m.NotNullable(true);
                });

            this.Bag(s => s.Settings,
            cm =>
            {
                cm.Lazy(NHibernate.Mapping.ByCode.CollectionLazy.NoLazy);
                // All together with DeleteOrphans saves and deletes entries along with the
                // setting, and deletes any entry removed from the list.
                cm.Cascade(NHibernate.Mapping.ByCode.Cascade.All | NHibernate.Mapping.ByCode.Cascade.DeleteOrphans);
                // Inverse leaves the InstrumentSettingId column to each entry's own Setting
                // reference, which is not nullable, so every added entry must have its Setting
                // set.
                cm.Inverse(true);
                cm.Key(a =>
                {
                    a.Column("InstrumentSettingId");
                    // The foreign key is also declared ON DELETE CASCADE, so the database removes
                    // the entries when their setting row is deleted.
                    a.OnDelete(NHibernate.Mapping.ByCode.OnDeleteAction.Cascade);
                });
            },
            m =>
            {
                m.OneToMany(x => x.Class(typeof(InstrumentSettingKeyValue)));
            });
        }

        public bool IsMappingClass
        {
            get { return true; }
        }
    }

    public class InstrumentSettingKeyValueMap : EntityMapping<InstrumentSettingKeyValue>, IEntityMap
    {
        public InstrumentSettingKeyValueMap()
        {
            this.ManyToOne(p => p.Name,
                m =>
                {
                    m.Lazy(NHibernate.Mapping.ByCode.LazyRelation.NoLazy);
                    m.ForeignKey("FK_InstrumentSettingKeyValue_NameId");
                    m.NotNullable(true);
                    // Persist saves a new Property along with the entry; an existing shared
                    // Property is only referenced.
                    m.Cascade(NHibernate.Mapping.ByCode.Cascade.Persist);
                    m.Column("NameId");
                });

            this.ManyToOne(p => p.Value,
                m =>
                {
                    m.Lazy(NHibernate.Mapping.ByCode.LazyRelation.NoLazy);
                    m.ForeignKey("FK_InstrumentSettingKeyValue_ValueId");
                    m.NotNullable(true);
                    m.Cascade(NHibernate.Mapping.ByCode.Cascade.Persist);
                    m.Column("ValueId");
                });

            this.ManyToOne(p => p.Setting,
                m =>
                {
                    m.ForeignKey("FK_InstrumentSettingKeyValue_InstrumentSettingId");
                    m.NotNullable(true);
                    m.Cascade(NHibernate.Mapping.ByCode.Cascade.Persist);
                    // Uses the same column as the Settings bag key, so this reference is what ties
                    // an entry to its setting.
                    m.Column("InstrumentSettingId");
                });
        }

        public bool IsMappingClass
        {
            get { return true; }
        }
    }
}
