/*
 * Entities of the instrument setting cache, apart from the data cache's types of the same names. A
 * data collector and a connection type each list connections. A connection has one setting
 * snapshot and a list of instruments, and an instrument has one setting snapshot. Snapshots are
 * hashed lists of key/values whose names and values are shared Property rows.
 */
namespace LORLEDOR.Cache.Instrument.Setting
{
    using System;
    using System.Collections.Generic;
    using LORLEDOR.Cache.Instrument;

    /// <summary>
    /// A distinct text (a setting name or value), stored once and shared.
    /// </summary>
    public class Property : Entity, IPropertyValue
    {
        public virtual string Value { get; set; }

        public override string ToString()
        {
            // Returns Value unchanged; the key/value ToString methods rely on it to print
            // "Name=Value".
            return this.Value;
        }
    }

    /// <summary>
    /// A name/value pair of a setting, both sides stored as Property rows.
    /// </summary>
    public interface ISettingKeyValue
    {
        /// <summary>
        /// Declared separately from the data cache's ISettingKeyValue because it uses this
        /// namespace's Property; connection and instrument setting entries both implement it.
        /// </summary>
        Property Name { get; set; }
        Property Value { get; set; }
    }

    /// <summary>
    /// A connection as the setting cache keeps it.
    /// </summary>
    public interface IConnection
    {
        /// <summary>
        /// Connection meets this get-only Id through the settable Id it inherits from Entity.
        /// </summary>
        Guid Id { get; }
    }

    /// <summary>
    /// The data collector (node) that owns the connections; its Name is the node name.
    /// </summary>
    public class DataCollector : Entity
    {
        public virtual string Name { get; set; }
        public virtual IList<Connection> Connections { get; set; } = new List<Connection>();
    }

    public class ConnectionType : Entity
    {
        public virtual string Name { get; set; }
        public virtual IList<Connection> Connections { get; set; } = new List<Connection>();
    }

    public class Connection : Entity, IConnection
    {
        public virtual string Name { get; set; }
        public virtual ConnectionType ConnectionType { get; set; }
        public virtual ConnectionSetting ConnectionSetting { get; set; }
        public virtual DataCollector DataCollector { get; set; }
        public virtual IList<Instrument> Instruments { get; set; } = new List<Instrument>();
    }

    public class ConnectionSetting : Entity
    {
        public virtual Guid Hash { get; set; }
        public virtual Connection Connection { get; set; }
        public virtual IList<ConnectionSettingKeyValue> Settings { get; set; } = new List<ConnectionSettingKeyValue>();
    }

    public class ConnectionSettingKeyValue : Entity, ISettingKeyValue
    {
        public virtual Property Name { get; set; }
        public virtual Property Value { get; set; }
        public virtual ConnectionSetting Setting { get; set; }

        public override string ToString()
        {
            return string.Format("{0}={1}", this.Name, this.Value);
        }
    }

    public class Instrument : Entity, IInstrument
    {
        /// <summary>
        /// Unlike the data cache's Instrument, this one holds only its connection and its setting,
        /// with no serial number, model or location.
        /// </summary>
        public virtual Connection Connection { get; set; }
        public virtual InstrumentSetting InstrumentSetting { get; set; }

        /// <summary>
        /// The class property returns the concrete InstrumentSetting, so the interface's
        /// IInstrumentSetting-typed member is implemented explicitly and returns the same object.
        /// </summary>
        IInstrumentSetting IInstrument.InstrumentSetting
        {
            get { return this.InstrumentSetting; }
        }
    }

    public class InstrumentSetting : Entity, IInstrumentSetting
    {
        public virtual Guid Hash { get; set; }
        public virtual Instrument Instrument { get; set; }
        public virtual IList<InstrumentSettingKeyValue> Settings { get; set; } = new List<InstrumentSettingKeyValue>();

        IEnumerable<IInstrumentSettingEntry> IInstrumentSetting.Settings
        {
            // Returns the list itself as IEnumerable<IInstrumentSettingEntry>, relying on the
            // covariance of IEnumerable<T>.
            get { return this.Settings; }
        }
    }

    public class InstrumentSettingKeyValue : Entity, ISettingKeyValue, IInstrumentSettingEntry
    {
        public virtual Property Name { get; set; }
        public virtual Property Value { get; set; }
        public virtual InstrumentSetting Setting { get; set; }

        IPropertyValue IInstrumentSettingEntry.Name
        {
            get { return this.Name; }
        }

        IPropertyValue IInstrumentSettingEntry.Value
        {
            get { return this.Value; }
        }

        public override string ToString()
        {
            // A null Name or Value formats as empty text, for example "=10".
            return string.Format("{0}={1}", this.Name, this.Value);
        }
    }
}
