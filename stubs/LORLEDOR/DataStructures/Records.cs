// Stands in for the record, setting and status classes of the absent LORLEDOR.DataStructures
// library, written from their callers (005, 009, 015, 025, 026, 032): a sample as it travels from
// an instrument point to the caches and the service clients.
using System;
using System.Collections.Generic;
using System.Runtime.Serialization;

namespace LORLEDOR.DataStructures
{
    public interface IChannelRecord
    {
        int Id { get; set; }
        string ChannelType { get; set; }
        string Label { get; set; }
        string Value { get; set; }
        string AlarmStatus { get; set; }
        List<string> FaultList { get; set; }
        ChannelSettings Settings { get; set; }
    }

    [DataContract]
    public class ChannelRecord : IChannelRecord
    {
        [DataMember] public int Id { get; set; }
        [DataMember] public string ChannelType { get; set; }
        [DataMember] public string Label { get; set; }
        [DataMember] public string Value { get; set; }
        [DataMember] public string AlarmStatus { get; set; }
        [DataMember] public List<string> FaultList { get; set; } = new List<string>();
        [DataMember] public ChannelSettings Settings { get; set; }
    }

    /// <summary>
    /// The settings of one channel; Id and ChannelType together name the channel.
    /// </summary>
    [DataContract]
    public class ChannelSettings
    {
        [DataMember] public int Id { get; set; }
        [DataMember] public string ChannelType { get; set; }
        [DataMember] public string Name { get; set; }
        [DataMember] public string Label { get; set; }
        [DataMember] public string Units { get; set; }
        [DataMember] public bool Enabled { get; set; }
        [DataMember] public double? ThresholdLow { get; set; }
        [DataMember] public double? ThresholdHigh { get; set; }
    }

    public interface IDeviceSettings
    {
        string SerialNumber { get; set; }
        string ModelName { get; set; }
        string ProductName { get; set; }
        string FirmwareVersion { get; set; }
        string SlaveAddress { get; set; }
        string FlowRate { get; set; }
        int Location { get; set; }
        uint? SampleTime { get; set; }
        uint? HoldTime { get; set; }
        uint? InitialDelay { get; set; }
        uint? SampleCycles { get; set; }
        DateTime? CalibrationDueDate { get; set; }
    }

    [DataContract]
    public class DeviceSettings : IDeviceSettings
    {
        [DataMember] public string SerialNumber { get; set; }
        [DataMember] public string ModelName { get; set; }
        [DataMember] public string ProductName { get; set; }
        [DataMember] public string FirmwareVersion { get; set; }
        [DataMember] public string SlaveAddress { get; set; }
        [DataMember] public string FlowRate { get; set; }
        [DataMember] public int Location { get; set; }
        [DataMember] public uint? SampleTime { get; set; }
        [DataMember] public uint? HoldTime { get; set; }
        [DataMember] public uint? InitialDelay { get; set; }
        [DataMember] public uint? SampleCycles { get; set; }
        [DataMember] public DateTime? CalibrationDueDate { get; set; }
    }

    /// <summary>
    /// One named setting of a device as sent to service clients.
    /// </summary>
    [DataContract]
    public class DeviceSetting
    {
        [DataMember] public string Name { get; set; }
        [DataMember] public string Value { get; set; }
    }

    public interface IDeviceStatus
    {
        List<KeyValuePair<string, bool>> StatusList { get; set; }
        bool Buffering { get; set; }
        bool Communicating { get; set; }
        bool Initialized { get; set; }
        bool NewData { get; set; }
        bool Running { get; set; }
        bool Sampling { get; set; }
        DateTimeOffset? LastContact { get; set; }
    }

    [DataContract]
    [KnownType(typeof(ApexZDeviceStatus))]
    public class DeviceStatus : IDeviceStatus
    {
        [DataMember] public List<KeyValuePair<string, bool>> StatusList { get; set; } = new List<KeyValuePair<string, bool>>();
        [DataMember] public bool Buffering { get; set; }
        [DataMember] public bool Communicating { get; set; }
        [DataMember] public bool Initialized { get; set; }
        [DataMember] public bool NewData { get; set; }
        [DataMember] public bool Running { get; set; }
        [DataMember] public bool Sampling { get; set; }
        [DataMember] public DateTimeOffset? LastContact { get; set; }
    }

    /// <summary>
    /// The status of an ApexZ unit, with the states only it reports.
    /// </summary>
    [DataContract]
    public class ApexZDeviceStatus : DeviceStatus
    {
        [DataMember] public bool? UsersEnabled { get; set; }
        [DataMember] public bool? RemoteMode { get; set; }
    }

    public interface IDeviceRecord
    {
        DateTimeOffset? TimeStamp { get; set; }
        uint? SampleTime { get; set; }
        int Location { get; set; }
        DeviceSettings InstrumentSettings { get; set; }
        DeviceStatus InstrumentStatus { get; set; }
        IList<IChannelRecord> Channels { get; set; }
        string Type { get; set; }
    }

    [DataContract]
    [KnownType(typeof(ChannelRecord))]
    [KnownType(typeof(ApexZDeviceStatus))]
    public class DeviceRecord : IDeviceRecord
    {
        [DataMember] public DateTimeOffset? TimeStamp { get; set; }
        [DataMember] public uint? SampleTime { get; set; }
        [DataMember] public int Location { get; set; }
        [DataMember] public DeviceSettings InstrumentSettings { get; set; }
        [DataMember] public DeviceStatus InstrumentStatus { get; set; }
        [DataMember] public IList<IChannelRecord> Channels { get; set; } = new List<IChannelRecord>();
        [DataMember] public string Type { get; set; }
    }
}
