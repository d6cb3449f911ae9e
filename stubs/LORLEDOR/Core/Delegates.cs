// Stands in for the event delegates and the data collector contract of the absent LORLEDOR
// library, written from their callers (015 and the InstrumentController of this stand-in).
using LORLEDOR.DataStructures;

namespace LORLEDOR.Core
{
    public delegate void NewSample(IDeviceRecord record);

    public delegate void NewMessage(IServiceMessage message);
}

namespace LORLEDOR.DataStructures
{
    using System;
    using System.Collections.Generic;
    using LORLEDOR.Core;

    /// <summary>
    /// What the service endpoints ask of the data collector.
    /// </summary>
    public interface IDataCollector
    {
        event NewMessage MessageReceived;
        event NewSample SampleReceived;

        string NodeName { get; }

        IServiceMessage AddConnection(string name, ConnectionTypes type, IEnumerable<KeyValuePair<string, string>> settings);
        IServiceMessage AddInstrument(string location, Guid connectionId, IEnumerable<KeyValuePair<string, string>> settings);
        IServiceMessage GetConnections(ConnectionTypes? type);
        IServiceMessage GetInstruments(Guid? instrumentId = null, Guid? connectionId = null, string serialNumber = null, string location = null, string modelName = null, string productName = null);
        IServiceMessage GetNodeName();
        IServiceMessage ProcessCommand(ICommand command);
        void ProcessRequest(IServiceMessage message);
        void PublishMessage(IServiceMessage message);
        void PublishMessage(IEnumerable<IServiceMessage> messages);
        IServiceMessage RemoveConnection(Guid connectionId);
        IEnumerable<IServiceMessage> RemoveInstrument(int location);
        IServiceMessage RemoveInstrument(Guid instrumentId);
        IEnumerable<IServiceMessage> StartInstrument(int location);
        IServiceMessage StartInstrument(Guid instrumentId);
        IEnumerable<IServiceMessage> StartInstrumentCacheDownload(int location);
        IEnumerable<IServiceMessage> StopInstrument(int location);
        IServiceMessage StopInstrument(Guid instrumentId);
        IServiceMessage UpdateConnection(Guid connectionId, IEnumerable<KeyValuePair<string, string>> settings);
        IEnumerable<IServiceMessage> UpdateInstrument(int location, IEnumerable<KeyValuePair<string, string>> settings);
        IServiceMessage UpdateInstrument(Guid instrumentId, IEnumerable<KeyValuePair<string, string>> settings);
        IEnumerable<IServiceMessage> UpdateInstrumentClock(int location, DateTimeOffset? time = null);
        IServiceMessage UpdateInstrumentClock(Guid instrumentId, DateTimeOffset? time = null);
        IServiceMessage UpdateNodeName(string serviceAddress, string name);
    }
}
