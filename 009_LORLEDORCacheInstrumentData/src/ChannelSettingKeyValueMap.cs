/*
 * Maps ChannelSettingKeyValue with NHibernate's by-code API as three required many-to-one links,
 * to a name, a value and the owning channel setting, each in its own foreign-key column indexed
 * under the key's name.
 */
using System;
using System.Linq;
using NHibernate.Mapping.ByCode;
using LORLEDOR.Cache.Instrument;

namespace LORLEDOR.Cache.Instrument.Data
{
    public class ChannelSettingKeyValueMap : EntityMapping<ChannelSettingKeyValue>, IEntityMap
    {
        public ChannelSettingKeyValueMap()
            : base()
        {
            ManyToOne(p => p.Name, m => { m.ForeignKey("FK_ChannelSettingKeyValue_NameId"); m.Index("FK_ChannelSettingKeyValue_NameId"); m.NotNullable(true); m.Cascade(Cascade.Persist); m.Column("NameId"); });
            ManyToOne(p => p.Value, m => { m.ForeignKey("FK_ChannelSettingKeyValue_ValueId"); m.Index("FK_ChannelSettingKeyValue_ValueId"); m.NotNullable(true); m.Cascade(Cascade.Persist); m.Column("ValueId"); });
            // Saving a key-value row cascades a persist to Name and Value but not to Setting, so
            // the setting must already be persistent when the row is flushed.
            ManyToOne(p => p.Setting, m => { m.ForeignKey("FK_ChannelSettingKeyValue_ChannelSettingId"); m.Index("FK_ChannelSettingKeyValue_ChannelSettingId"); m.Column("ChannelSettingId"); m.NotNullable(true); });
        }

        public bool IsMappingClass { get { return true; } }
    }
}
