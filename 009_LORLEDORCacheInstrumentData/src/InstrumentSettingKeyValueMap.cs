/*
 * Maps InstrumentSettingKeyValue as three required many-to-one links, to a name, a value and the
 * owning instrument setting, each stored in an indexed foreign-key column.
 */
using System;
using System.Linq;
using NHibernate.Mapping.ByCode;
using LORLEDOR.Cache.Instrument;

namespace LORLEDOR.Cache.Instrument.Data
{
    public class InstrumentSettingKeyValueMap : EntityMapping<InstrumentSettingKeyValue>, IEntityMap
    {
        public InstrumentSettingKeyValueMap()
            : base()
        {
            ManyToOne(p => p.Name, m => { m.ForeignKey("FK_InstrumentSettingKeyValue_NameId"); m.Index("FK_InstrumentSettingKeyValue_NameId"); m.NotNullable(true); m.Cascade(Cascade.Persist); m.Column("NameId"); });
            ManyToOne(p => p.Value, m => { m.ForeignKey("FK_InstrumentSettingKeyValue_ValueId"); m.Index("FK_InstrumentSettingKeyValue_ValueId"); m.NotNullable(true); m.Cascade(Cascade.Persist); m.Column("ValueId"); });
            // Only Name and Value receive a cascaded persist, so the setting must already be saved
            // before this row is flushed.
            ManyToOne(p => p.Setting, m => { m.ForeignKey("FK_InstrumentSettingKeyValue_InstrumentSettingId"); m.Index("FK_InstrumentSettingKeyValue_InstrumentSettingId"); m.NotNullable(true); m.Column("InstrumentSettingId"); });
        }

        public bool IsMappingClass { get { return true; } }
    }
}
