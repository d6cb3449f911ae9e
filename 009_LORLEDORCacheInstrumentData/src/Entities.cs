/*
 * NHibernate entities of the instrument data cache. An instrument owns channels, samples, a
 * current setting and a current status. A sample links the setting and status it was taken under
 * and a list of channel records. Each channel record points at its channel, its channel setting
 * and its faults. Setting and status snapshots are lists of key/values whose names and values are
 * shared Property rows, and most of them carry a Guid Hash. InstrumentHashes is a plain class, not
 * an Entity, that gathers those hashes for one instrument.
 */
using System;
using System.Collections.Generic;
using LORLEDOR.Cache.Instrument;
using LORLEDOR.Core;

namespace LORLEDOR.Cache.Instrument.Data
{
    /// <summary>
    /// A distinct text (a setting name or value, a fault), stored once and shared.
    /// </summary>
    public class Property : Entity, IPropertyValue
    {
        public virtual string Value { get; set; }

        public override string ToString()
        {
            // Returns the stored text unchanged, so a Property with a null Value yields null; the
            // key/value ToString methods use this to print names and values.
            return Value;
        }
    }

    /// <summary>
    /// A name/value pair of a setting snapshot, both sides stored as Property rows.
    /// </summary>
    public interface ISettingKeyValue
    {
        /// <summary>
        /// Channel setting, instrument setting and instrument status entries all implement this,
        /// which lets DataCache's generic Load initialize their Name and Value the same way.
        /// </summary>
        Property Name { get; set; }
        Property Value { get; set; }
    }

    public class Instrument : Entity, IInstrument
    {
        public virtual string ProductName { get; set; }
        public virtual string Model { get; set; }
        public virtual int Location { get; set; }
        public virtual string SerialNumber { get; set; }
        /// <summary>
        /// Channels and Samples start as empty lists rather than null, so a new instrument can take
        /// items before it is saved; NHibernate puts its own collections here when it loads a row.
        /// </summary>
        public virtual IList<Channel> Channels { get; set; } = new List<Channel>();
        public virtual IList<Sample> Samples { get; set; } = new List<Sample>();
        public virtual InstrumentSetting Setting { get; set; }
        public virtual InstrumentStatus Status { get; set; }

        /// <summary>
        /// The interface calls this InstrumentSetting while the class calls it Setting; the
        /// explicit implementation returns the same object.
        /// </summary>
        IInstrumentSetting IInstrument.InstrumentSetting
        {
            get { return Setting; }
        }
    }

    public class Channel : Entity
    {
        public Channel()
        {
        }

        public Channel(Guid id) : base(id)
        {
        }

        public virtual string Name { get; set; }
        public virtual string Label { get; set; }
        public virtual int Identifier { get; set; }
        public virtual string ChannelType { get; set; }
        public virtual bool Enabled { get; set; }
        public virtual Guid Hash { get; set; }
        public virtual IList<ChannelRecord> ChannelRecords { get; set; } = new List<ChannelRecord>();
        public virtual Instrument Instrument { get; set; }
        public virtual ChannelSetting Setting { get; set; }

        /// <summary>
        /// The channel's identity for its hash: name, label, id, type and enabled state.
        /// </summary>
        public override string ToString()
        {
            // For Name "T1", Label "Temp", Identifier 3, ChannelType "AI" and Enabled true, the
            // result is five CRLF-separated lines ending "Enabled: True". Hash, Instrument and
            // Setting are left out, so only these five fields change the text.
            return string.Format("Name: {0}\r\nLabel: {1}\r\nIdentifier: {2}\r\nChannelType: {3}\r\nEnabled: {4}", Name, Label, Identifier, ChannelType, Enabled);
        }
    }

    public class ChannelSetting : Entity
    {
        public ChannelSetting()
        {
        }

        public ChannelSetting(Guid id) : base(id)
        {
        }

        public virtual Guid Hash { get; set; }
        public virtual Channel Channel { get; set; }
        public virtual IList<ChannelSettingKeyValue> Settings { get; set; } = new List<ChannelSettingKeyValue>();
    }

    public class ChannelSettingKeyValue : Entity, ISettingKeyValue
    {
        public virtual Property Name { get; set; }
        public virtual Property Value { get; set; }
        public virtual ChannelSetting Setting { get; set; }

        public override string ToString()
        {
            // Name and Value format through Property.ToString, so Name "Range" with Value "10"
            // gives "Range=10"; a null Property formats as empty text, giving "=10".
            return string.Format("{0}={1}", Name, Value);
        }
    }

    public class InstrumentSetting : Entity, IInstrumentSetting
    {
        public virtual Guid Hash { get; set; }
        public virtual Instrument Instrument { get; set; }
        public virtual IList<InstrumentSettingKeyValue> Settings { get; set; } = new List<InstrumentSettingKeyValue>();

        /// <summary>
        /// Hands out the same list, uncopied, as IEnumerable&lt;IInstrumentSettingEntry&gt;. This
        /// compiles because IEnumerable&lt;T&gt; is covariant and every InstrumentSettingKeyValue
        /// is an IInstrumentSettingEntry.
        /// </summary>
        IEnumerable<IInstrumentSettingEntry> IInstrumentSetting.Settings
        {
            get { return Settings; }
        }
    }

    public class InstrumentSettingKeyValue : Entity, ISettingKeyValue, IInstrumentSettingEntry
    {
        public virtual Property Name { get; set; }
        public virtual Property Value { get; set; }
        public virtual InstrumentSetting Setting { get; set; }

        /// <summary>
        /// The explicit Name and Value return the same Property rows typed as IPropertyValue, which
        /// Property implements.
        /// </summary>
        IPropertyValue IInstrumentSettingEntry.Name
        {
            get { return Name; }
        }

        IPropertyValue IInstrumentSettingEntry.Value
        {
            get { return Value; }
        }

        public override string ToString()
        {
            return string.Format("{0}={1}", Name, Value);
        }
    }

    public class InstrumentStatus : Entity
    {
        public virtual Guid Hash { get; set; }
        public virtual Instrument Instrument { get; set; }
        public virtual IList<InstrumentStatusKeyValue> Settings { get; set; } = new List<InstrumentStatusKeyValue>();
    }

    public class InstrumentStatusKeyValue : Entity, ISettingKeyValue
    {
        public virtual Property Name { get; set; }
        public virtual Property Value { get; set; }
        public virtual InstrumentStatus Status { get; set; }

        public override string ToString()
        {
            return string.Format("{0}={1}", Name, Value);
        }
    }

    /// <summary>
    /// One recorded sample of an instrument at a location; RecordedAt and Location are unique
    /// together.
    /// </summary>
    public class Sample : Entity
    {
        public virtual DateTime RecordedAt { get; set; }
        public virtual int Location { get; set; }
        public virtual int SampleTime { get; set; }
        public virtual Instrument Instrument { get; set; }
        public virtual InstrumentSetting InstrumentSetting { get; set; }
        public virtual InstrumentStatus InstrumentStatus { get; set; }
        public virtual IList<ChannelRecord> ChannelRecords { get; set; } = new List<ChannelRecord>();
    }

    public class ChannelRecord : Entity
    {
        public virtual double Value { get; set; }
        public virtual DataQuality Quality { get; set; }
        /// <summary>
        /// Unlike Sample.RecordedAt, this time is nullable, so a channel record may carry no time
        /// of its own.
        /// </summary>
        public virtual DateTime? RecordedAt { get; set; }
        public virtual string AlarmStatus { get; set; }
        public virtual Channel Channel { get; set; }
        public virtual Sample Sample { get; set; }
        public virtual ChannelSetting ChannelSetting { get; set; }
        public virtual IList<ChannelRecordFault> Faults { get; set; } = new List<ChannelRecordFault>();
    }

    public class ChannelRecordFault : Entity
    {
        public virtual string Description { get; set; }
        /// <summary>
        /// Value is a shared Property row like a setting value, while Description is plain text
        /// kept on the fault row.
        /// </summary>
        public virtual Property Value { get; set; }
        public virtual ChannelRecord ChannelRecord { get; set; }
    }

    /// <summary>
    /// The hashes of an instrument's setting, status, channels and channel settings, kept to spot
    /// what a new record changes. Channel keys pack the channel type into the thousands.
    /// </summary>
    public class InstrumentHashes
    {
        public Instrument Instrument { get; set; }
        /// <summary>
        /// Nullable, so a missing setting or status hash can be held; the two dictionaries are not
        /// initialized and stay null until assigned.
        /// </summary>
        public Guid? InstrumentSetting { get; set; }
        public Guid? InstrumentStatus { get; set; }
        public IDictionary<int, Guid> Channels { get; set; }
        public IDictionary<int, Guid> ChannelSettings { get; set; }
    }
}
