// Stands in for the instrument and connection structures, commands and service messages of the
// absent LORLEDOR.DataStructures library, written from their callers (005, 015, 025, 032): what an
// instrument point or a connection tells the service about itself.
using System;
using System.Collections.Generic;
using System.Runtime.Serialization;
using LORLEDOR.Core;

namespace LORLEDOR.DataStructures
{
    public interface IInstrumentStructure
    {
        Guid Id { get; set; }
        Guid ConnectionId { get; set; }
        IDeviceSettings Settings { get; set; }
        IDeviceStatus Status { get; set; }
        IList<ChannelSettings> Channels { get; set; }
    }

    [DataContract]
    [KnownType(typeof(DeviceSettings))]
    [KnownType(typeof(DeviceStatus))]
    [KnownType(typeof(ApexZDeviceStatus))]
    public class InstrumentStructure : IInstrumentStructure
    {
        [DataMember] public Guid Id { get; set; }
        [DataMember] public Guid ConnectionId { get; set; }
        [DataMember] public IDeviceSettings Settings { get; set; } = new DeviceSettings();
        [DataMember] public IDeviceStatus Status { get; set; } = new DeviceStatus();
        [DataMember] public IList<ChannelSettings> Channels { get; set; } = new List<ChannelSettings>();
    }

    public interface IConnectionStructure
    {
        Guid Id { get; set; }
        string Name { get; set; }
        ConnectionTypes ConnectionType { get; set; }
        string IPAddress { get; set; }
        string Port { get; set; }
        string ComPort { get; set; }
        IList<KeyValuePair<string, string>> Settings { get; set; }
    }

    [DataContract]
    public class ConnectionStructure : IConnectionStructure
    {
        [DataMember] public Guid Id { get; set; }
        [DataMember] public string Name { get; set; }
        [DataMember] public ConnectionTypes ConnectionType { get; set; }
        [DataMember] public string IPAddress { get; set; }
        [DataMember] public string Port { get; set; }
        [DataMember] public string ComPort { get; set; }
        [DataMember] public IList<KeyValuePair<string, string>> Settings { get; set; } = new List<KeyValuePair<string, string>>();
    }

    /// <summary>
    /// A command for the instruments that Identifier names: a location number or an instrument id.
    /// </summary>
    public interface ICommand
    {
        string Name { get; set; }
        string Identifier { get; set; }
        IEnumerable<KeyValuePair<string, string>> Settings { get; set; }
    }

    [DataContract]
    public class Command : ICommand
    {
        [DataMember] public string Name { get; set; }
        [DataMember] public string Identifier { get; set; }
        [DataMember] public IEnumerable<KeyValuePair<string, string>> Settings { get; set; } = new List<KeyValuePair<string, string>>();
    }

    /// <summary>
    /// A message between the data collector and its clients; Type names a MessageType.
    /// </summary>
    public interface IServiceMessage
    {
        string Type { get; set; }
        object Data { get; set; }
        bool Success { get; set; }
        string Message { get; set; }
        string From { get; set; }
        string To { get; set; }
        string Origin { get; set; }
        string Id { get; set; }
    }

    [DataContract]
    public class ServiceMessage : IServiceMessage
    {
        [DataMember] public string Type { get; set; }
        [DataMember] public object Data { get; set; }
        [DataMember] public bool Success { get; set; }
        [DataMember] public string Message { get; set; }
        [DataMember] public string From { get; set; }
        [DataMember] public string To { get; set; }
        [DataMember] public string Origin { get; set; }
        [DataMember] public string Id { get; set; }
    }
}
