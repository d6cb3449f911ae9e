/*
 * Maps the key-value, connection, connection type, data collector, property and instrument
 * entities to tables with NHibernate mapping-by-code. Each parent's inverse bag uses the same key
 * column as the child's many-to-one: ConnectionId, ConnectionTypeId and DataCollectorId. Renaming
 * a column therefore means changing both sides. Saves and deletes cascade down from data collector
 * to connection to instrument and their settings. Many-to-one parents are only persisted, never
 * deleted, through the child.
 */
using System;
using System.Linq;
using NHibernate.Mapping.ByCode;
using NHibernate.Mapping.ByCode.Conformist;

namespace LORLEDOR.Cache.Instrument.Setting {
  public class ConnectionSettingKeyValueMap : EntityMapping<ConnectionSettingKeyValue>, IEntityMap
  {
    public ConnectionSettingKeyValueMap()
    {
      ManyToOne(
              p => p.Name,
              m => 
              {
                // NoLazy loads the referenced name with this row instead of as a proxy. Persist
                // saves a new name entity along with this row. Value below follows the same
                // pattern.
                m.Lazy(NHibernate.Mapping.ByCode.LazyRelation.NoLazy);
                m.ForeignKey("FK_ConnectionSettingKeyValue_NameId");
                m.NotNullable(true);
                m.Cascade(NHibernate.Mapping.ByCode.Cascade.Persist);
                m.Column("NameId");
              });

      ManyToOne(
      p => p.Value,
      m =>
      {
        m.Lazy(NHibernate.Mapping.ByCode.LazyRelation.NoLazy);
        m.ForeignKey("FK_ConnectionSettingKeyValue_ValueId");
        m.NotNullable(true);
        m.Cascade(NHibernate.Mapping.ByCode.Cascade.Persist);
        m.Column("ValueId");
      });

      ManyToOne(
      p => p.Setting,
      m =>
      {
        // No Lazy call here, so Setting keeps NHibernate's default laziness, unlike Name and
        // Value.
        m.ForeignKey("FK_ConnectionSettingKeyValue_ConectionSettingId");
        m.NotNullable(true);
        m.Cascade(NHibernate.Mapping.ByCode.Cascade.Persist);
        m.Column("ConnectionSettingId");
      });

    }

    public bool IsMappingClass { get { return true; } }  
  }

  public class ConnectionMap : EntityMapping<Connection>, IEntityMap
  {
    public ConnectionMap()
    {

      Property(
                p => p.Name,
                m =>
                {
                  m.Index("Idx_Connection_Name");
                });

      ManyToOne(
                p => p.ConnectionType,
                m =>
                {
                  m.Lazy(NHibernate.Mapping.ByCode.LazyRelation.NoLazy);
                  m.ForeignKey("FK_Connection_ConnectionTypeId");
                  m.NotNullable(true);
                  m.Column("ConnectionTypeId");
                  m.Cascade(NHibernate.Mapping.ByCode.Cascade.Persist);
                });

      // The setting is found through ConnectionSetting's Connection property rather than a shared
      // primary key. All plus DeleteOrphans saves and deletes it together with the connection.
      OneToOne(
                p => p.ConnectionSetting,
                m =>
                {
                  m.Lazy(NHibernate.Mapping.ByCode.LazyRelation.NoLazy);
                  m.Cascade(NHibernate.Mapping.ByCode.Cascade.All.Include(NHibernate.Mapping.ByCode.Cascade.DeleteOrphans));
                  m.PropertyReference(typeof(ConnectionSetting).GetPropertyOrFieldMatchingName("Connection"));
                });

      ManyToOne(
      p => p.DataCollector,
      m =>
      {
        m.ForeignKey("FK_Connection_DataCollectorId");
        m.NotNullable(true);
        m.Cascade(NHibernate.Mapping.ByCode.Cascade.Persist);
        m.Column("DataCollectorId");
      });

      // DeleteOrphans deletes an instrument row once it is removed from this list instead of only
      // unlinking it.
      Bag(s => s.Instruments, cm => {
        cm.Cascade(NHibernate.Mapping.ByCode.Cascade.All.Include(NHibernate.Mapping.ByCode.Cascade.DeleteOrphans));
        // The collection is inverse, so the Instrument's own many-to-one alone writes ConnectionId
        // on the instrument rows.
        cm.Inverse(true);
        cm.Lazy(NHibernate.Mapping.ByCode.CollectionLazy.NoLazy);
        cm.Key(a => a.Column("ConnectionId"));
      }, m => m.OneToMany(x => x.Class(typeof(Instrument))));

    }

    public bool IsMappingClass { get { return true; } }  
  }

  public class ConnectionTypeMap : EntityMapping<ConnectionType>, IEntityMap
  {
    public ConnectionTypeMap()
    {
    Property(p => p.Name, m =>
    {
      m.Index("Idx_ConnectionType_Name");
      m.UniqueKey("AK_ConnectionType");
      m.Unique(true);
    });

    Bag(s => s.Connections, cm => {
      // Only DeleteOrphans cascades here, so saving a type never saves its connections. Removing a
      // connection from the list still deletes it.
      cm.Cascade(NHibernate.Mapping.ByCode.Cascade.DeleteOrphans);
      cm.Inverse(true);
      cm.Lazy(NHibernate.Mapping.ByCode.CollectionLazy.Lazy);
      cm.Key(a => a.Column("ConnectionTypeId"));
    }, m => m.OneToMany(x => x.Class(typeof(Connection))));

    }    

    public bool IsMappingClass { get { return true; } }  
  }

  public class DataCollectorMap : EntityMapping<DataCollector>, IEntityMap
{
  public DataCollectorMap()
  {
    Property(
              p => p.Name,
              m =>
              {
                m.Index("Idx_Connection_Name");
              });

    // Eager and cascading, so loading or deleting a collector also reaches its connections and,
    // through ConnectionMap, their instruments.
    Bag(s => s.Connections, cm => {
      cm.Cascade(NHibernate.Mapping.ByCode.Cascade.All.Include(NHibernate.Mapping.ByCode.Cascade.DeleteOrphans));
      cm.Inverse(true);
      cm.Lazy(NHibernate.Mapping.ByCode.CollectionLazy.NoLazy);
      cm.Key(a => a.Column("DataCollectorId"));
    }, m => m.OneToMany(x => x.Class(typeof(Connection))));

  }

  public bool IsMappingClass { get { return true; } }  
  }

  public class PropertyMap : EntityMapping<Property>, IEntityMap
  {
    public PropertyMap()
    {
      Property(
                p => p.Value,
                m =>
                {
                  // A second row with the same Value is rejected by the AK_Property unique key.
                  m.Unique(true);
                  m.UniqueKey("AK_Property");
                });

    }

    public bool IsMappingClass { get { return true; } }   
  }

  public class InstrumentMap : EntityMapping<Instrument>, IEntityMap
{
  public InstrumentMap()
  {
    ManyToOne(
              p => p.Connection,
              m =>
              {
                m.ForeignKey("FK_Instrument_ConnectionId");
                // An instrument cannot be saved without a connection.
                m.NotNullable(true);
                m.Cascade(NHibernate.Mapping.ByCode.Cascade.Persist);
                m.Column("ConnectionId");
              });

    OneToOne(
    p => p.InstrumentSetting,
    m =>
    {
      m.Lazy(NHibernate.Mapping.ByCode.LazyRelation.NoLazy);
      m.Cascade(NHibernate.Mapping.ByCode.Cascade.All.Include(NHibernate.Mapping.ByCode.Cascade.DeleteOrphans));
      // The setting row holds the link through its Instrument property.
      m.PropertyReference(typeof(InstrumentSetting).GetPropertyOrFieldMatchingName("Instrument"));
    });
  }

  public bool IsMappingClass { get { return true; } }  
      }
  
}
