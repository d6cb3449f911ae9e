// Stands in for IInstrument of the absent LORLEDOR library, written from its callers
// (017's DriverManager reads the instrument's "DataCollector Driver" setting; 009, 011 and 014 pass
// instruments by id): an instrument as the setting cache keeps it. It sits in the root namespace,
// where each caller's code finds it (014's SettingCache and 017's IDriverManager import nothing
// that would hold it).
using System;
using System.Collections.Generic;

namespace LORLEDOR
{
    public interface IInstrument
    {
        Guid Id { get; }

        IInstrumentSetting InstrumentSetting { get; }
    }

    /// <summary>
    /// The named settings of an instrument.
    /// </summary>
    public interface IInstrumentSetting
    {
        IEnumerable<IInstrumentSettingEntry> Settings { get; }
    }

    /// <summary>
    /// One setting: Name.Value is its name, Value.Value its text.
    /// </summary>
    public interface IInstrumentSettingEntry
    {
        IPropertyValue Name { get; }

        IPropertyValue Value { get; }
    }

    public interface IPropertyValue
    {
        string Value { get; }
    }
}
