/*
 * Declares the two session-based WCF service contracts, both paired with
 * IInstrumentServiceCallback. IInstrumentHostService is disposable and works on subscription
 * objects. IInstrumentService manages connections and addresses instruments by location number or
 * Guid. Most operations are one-way, and GetInstruments, GetConnections and GetNodeName are the
 * only request-reply ones. For the rest, the only return path these contracts declare is the
 * callback's DataReceived and MessageReceived. PublishData and PublishMessage in each interface
 * carry no OperationContract, so they are plain interface methods that remote callers cannot
 * reach.
 */
using System;
using System.Collections.Generic;
using System.ServiceModel;
using LORLEDOR.Communication;
using LORLEDOR.Core;
using LORLEDOR.DataStructures;

namespace LORLEDOR.Service
{
    /// <summary>
    /// SessionMode.Required gives each client its own session, which the duplex callback contract
    /// needs; a binding without session support is rejected when the service host opens.
    /// </summary>
    [ServiceContract(SessionMode = SessionMode.Required, CallbackContract = (typeof(IInstrumentServiceCallback)))]
    [ServiceKnownType(typeof(ChannelRecord))]
    [ServiceKnownType(typeof(ChannelSettings))]
    [ServiceKnownType(typeof(Command))]
    [ServiceKnownType(typeof(DataQuality))]
    [ServiceKnownType(typeof(DeviceRecord))]
    [ServiceKnownType(typeof(DeviceSetting))]
    [ServiceKnownType(typeof(DeviceSettings))]
    [ServiceKnownType(typeof(DeviceStatus))]
    [ServiceKnownType(typeof(ApexZDeviceStatus))]
    [ServiceKnownType(typeof(InstrumentStructure))]
    [ServiceKnownType(typeof(InstrumentSubscription))]
    [ServiceKnownType(typeof(List<ChannelSettings>))]
    [ServiceKnownType(typeof(List<DeviceSetting>))]
    [ServiceKnownType(typeof(List<InstrumentStructure>))]
    [ServiceKnownType(typeof(List<KeyValuePair<string, string>>))]
    [ServiceKnownType(typeof(ServiceMessage))]
    public interface IInstrumentHostService : IDisposable
    {
        /// <summary>
        /// Being one-way, a failure inside this operation is not returned to the caller as a fault.
        /// </summary>
        [OperationContract(IsOneWay = true)]
        void AddDataCollector(String nodeName, String ipAddress, Int32? port = null, String fullUrl = null);

        /// <summary>
        /// Defaults are page 1, 100 records per page and timeStampDescending false. Because the
        /// call is one-way, records cannot come back as a return value; the callback contract is
        /// the only path back.
        /// </summary>
        [OperationContract(IsOneWay = true)]
        void AsyncGetRecords(IInstrumentSubscription subscription, Int32 location, DateTime? startDate = null, DateTime? endDate = null, Boolean timeStampDescending = false, Int32 page = 1, Int32 pageSize = 100);

        /// <summary>
        /// Takes the same location and date filters as AsyncGetRecords but no paging arguments, so
        /// a count and a page request can pass the same filter values.
        /// </summary>
        [OperationContract(IsOneWay = true)]
        void AsyncGetRecordsCount(IInstrumentSubscription subscription, Int32 location, DateTime? startDate = null, DateTime? endDate = null);

        #region (6) ProcessCommand

        /// <summary>
        /// The subscription defaults to null, so a command can be sent without naming one.
        /// </summary>
        [OperationContract(IsOneWay = true)]
        void ProcessCommand(ICommand command, IInstrumentSubscription subscription = null);

        #endregion (6) ProcessCommand

        #region (2) PublishData

        /// <summary>
        /// Without OperationContract, WCF leaves this method out of the service description, and
        /// remote clients cannot call it.
        /// </summary>
        void PublishData(String nodeName, IDeviceRecord record);

        #endregion (2) PublishData

        #region (3) PublishMessage

        void PublishMessage(String nodeName, IServiceMessage message);

        #endregion (3) PublishMessage

        #region (10) StartInstrumentCacheDownload

        [OperationContract(IsOneWay = true)]
        void StartInstrumentCacheDownload(IInstrumentSubscription subscription);

        #endregion (10) StartInstrumentCacheDownload

        #region StartInstrument

        [OperationContract(IsOneWay = true)]
        void StartInstrument(IInstrumentSubscription subscription);

        #endregion StartInstrument

        #region GetInstrument

        [OperationContract(IsOneWay = true)]
        void GetInstrument(IInstrumentSubscription subscription);

        #endregion GetInstrument

        #region StopInstrument

        [OperationContract(IsOneWay = true)]
        void StopInstrument(IInstrumentSubscription subscription);

        #endregion StopInstrument

        #region Subscribe

        /// <summary>
        /// IsTerminating = false is the default, so the session stays open after subscribing;
        /// Unsubscribe is the call that ends it.
        /// </summary>
        [OperationContract(IsOneWay = true, IsTerminating = false)]
        void Subscribe(IInstrumentSubscription subscription);

        #endregion Subscribe

        #region Unsubscribe

        /// <summary>
        /// IsTerminating closes the session after this call, so the client needs a new channel and
        /// session before it calls any other operation.
        /// </summary>
        [OperationContract(IsOneWay = true, IsTerminating = true)]
        void Unsubscribe(IInstrumentSubscription subscription);

        #endregion Unsubscribe

        #region UpdateInstrument

        /// <summary>
        /// Settings are string key-value pairs; because
        /// List&lt;KeyValuePair&lt;string,string&gt;&gt; is a known type, a list can be sent where
        /// IEnumerable is declared.
        /// </summary>
        [OperationContract(IsOneWay = true)]
        void UpdateInstrument(IInstrumentSubscription subscription, IEnumerable<KeyValuePair<String, String>> settings);

        #endregion UpdateInstrument
    }

    /// <summary>
    /// Defines the service methods that a client can call
    /// </summary>
    [ServiceContract(SessionMode = SessionMode.Required, CallbackContract = (typeof(IInstrumentServiceCallback)))]
    [ServiceKnownType(typeof(ChannelRecord))]
    [ServiceKnownType(typeof(ChannelSettings))]
    [ServiceKnownType(typeof(Command))]
    [ServiceKnownType(typeof(ConnectionStructure))]
    [ServiceKnownType(typeof(ConnectionStructure[]))]
    [ServiceKnownType(typeof(Cache.Instrument.Setting.Connection))]
    [ServiceKnownType(typeof(Cache.Instrument.Setting.ConnectionSetting))]
    [ServiceKnownType(typeof(Cache.Instrument.Setting.ConnectionSettingKeyValue))]
    [ServiceKnownType(typeof(DataQuality))]
    [ServiceKnownType(typeof(DeviceSetting))]
    [ServiceKnownType(typeof(DeviceSettings))]
    [ServiceKnownType(typeof(DeviceStatus))]
    [ServiceKnownType(typeof(ApexZDeviceStatus))]
    [ServiceKnownType(typeof(DeviceRecord))]
    [ServiceKnownType(typeof(Guid))]
    [ServiceKnownType(typeof(Cache.Instrument.Setting.Instrument))]
    [ServiceKnownType(typeof(Cache.Instrument.Setting.InstrumentSetting))]
    [ServiceKnownType(typeof(Cache.Instrument.Setting.InstrumentSettingKeyValue))]
    [ServiceKnownType(typeof(InstrumentStructure))]
    [ServiceKnownType(typeof(InstrumentSubscription))]
    [ServiceKnownType(typeof(List<ChannelSettings>))]
    [ServiceKnownType(typeof(List<DeviceSetting>))]
    [ServiceKnownType(typeof(List<InstrumentStructure>))]
    [ServiceKnownType(typeof(List<KeyValuePair<string, string>>))]
    [ServiceKnownType(typeof(Cache.Instrument.Setting.Property))]
    [ServiceKnownType(typeof(ServiceMessage))]
    public interface IInstrumentService
    {
        #region (1) AddConnection

        /// <summary>
        /// Connections are created by name and type but later addressed only by Guid, as
        /// RemoveConnection and UpdateConnectionById show.
        /// </summary>
        [OperationContract(IsOneWay = true)]
        void AddConnection(String name, ConnectionTypes type, IEnumerable<KeyValuePair<String, String>> settings);

        #endregion (1) AddConnection

        #region (2) AddInstrument

        /// <summary>
        /// Location is passed as text here, while the remove, start, stop and update operations
        /// take it as an Int32.
        /// </summary>
        [OperationContract(IsOneWay = true)]
        void AddInstrument(String location, Guid connectionId, IEnumerable<KeyValuePair<String, String>> settings);

        #endregion (2) AddInstrument

        #region (3) GetInstruments

        /// <summary>
        /// Request-reply, with every filter optional. Its location filter is text, while
        /// AsyncGetInstruments takes a nullable Int32.
        /// </summary>
        [OperationContract]
        IEnumerable<IInstrumentStructure> GetInstruments(Guid? instrumentId = null, Guid? connectionId = null, String serialNumber = null, String location = null, String modelName = null, String productName = null);

        #endregion (3) GetInstruments

        #region (4) AsyncGetInstruments

        /// <summary>
        /// One-way counterpart of GetInstruments, with no return value.
        /// </summary>
        [OperationContract(IsOneWay = true)]
        void AsyncGetInstruments(Guid? instrumentId = null, Guid? connectionId = null, String serialNumber = null, Int32? location = null, String modelName = null, String productName = null);

        #endregion (4) AsyncGetInstruments

        #region (5) AsyncGetNodeName

        [OperationContract(IsOneWay = true)]
        void AsyncGetNodeName();

        #endregion (5) AsyncGetNodeName

        #region (6) GetConnections

        /// <summary>
        /// Request-reply; the known types ConnectionStructure and ConnectionStructure[] let the
        /// serializer send the concrete objects behind IConnectionStructure.
        /// </summary>
        [OperationContract]
        IEnumerable<IConnectionStructure> GetConnections(ConnectionTypes? type = null);

        #endregion (6) GetConnections

        #region (7) GetNodeName

        /// <summary>
        /// Request-reply; AsyncGetNodeName is the one-way form.
        /// </summary>
        [OperationContract]
        String GetNodeName();

        #endregion (7) GetNodeName

        #region (8) ProcessCommand

        /// <summary>
        /// Takes only a command; the host contract's version also accepts an optional subscription.
        /// </summary>
        [OperationContract(IsOneWay = true)]
        void ProcessCommand(ICommand command);

        #endregion (8) ProcessCommand

        #region ProcessMessage

        [OperationContract(IsOneWay = true)]
        void ProcessMessage(IServiceMessage message);

        #endregion ProcessMessage

        #region (9) PublishData

        /// <summary>
        /// Like PublishMessage below, this has no OperationContract and is not exposed to remote
        /// clients.
        /// </summary>
        void PublishData(IDeviceRecord record);

        #endregion (9) PublishData

        #region PublishMessage

        void PublishMessage(IServiceMessage message);

        #endregion PublishMessage

        #region (10) RemoveInstrument

        /// <summary>
        /// Most instrument operations come in pairs: one keyed by the Int32 location number and a
        /// ById form keyed by the instrument's Guid.
        /// </summary>
        [OperationContract(IsOneWay = true)]
        void RemoveInstrument(Int32 location);

        #endregion (10) RemoveInstrument

        #region (11) RemoveInstrumentById

        [OperationContract(IsOneWay = true)]
        void RemoveInstrumentById(Guid instrumentId);

        #endregion (11) RemoveInstrumentById

        #region (12) RemoveConnection

        [OperationContract(IsOneWay = true)]
        void RemoveConnection(Guid connectionId);

        #endregion (12) RemoveConnection

        #region (13) StartInstrument

        [OperationContract(IsOneWay = true)]
        void StartInstrument(Int32 location);

        #endregion (13) StartInstrument

        #region (14) StartInstrumentById

        [OperationContract(IsOneWay = true)]
        void StartInstrumentById(Guid instrumentId);

        #endregion (14) StartInstrumentById

        #region (14) StartInstrumentCacheDownload

        /// <summary>
        /// Only a location-number form exists here; the host contract's version takes a
        /// subscription instead.
        /// </summary>
        [OperationContract(IsOneWay = true)]
        void StartInstrumentCacheDownload(Int32 location);

        #endregion (14) StartInstrumentCacheDownload

        #region (15) StopInstrument

        [OperationContract(IsOneWay = true)]
        void StopInstrument(Int32 location);

        #endregion (15) StopInstrument

        #region (16) StopInstrumentById

        [OperationContract(IsOneWay = true)]
        void StopInstrumentById(Guid instrumentId);

        #endregion (16) StopInstrumentById

        #region (17) Subscribe

        /// <summary>
        /// Takes no arguments, unlike the host contract's Subscribe, which receives a subscription
        /// object.
        /// </summary>
        [OperationContract(IsOneWay = true)]
        void Subscribe();

        #endregion (17) Subscribe

        #region (18) Unsubscribe

        [OperationContract(IsOneWay = true, IsTerminating = true)]
        void Unsubscribe();

        #endregion (18) Unsubscribe

        #region (19) UpdateConnectionById

        [OperationContract(IsOneWay = true)]
        void UpdateConnectionById(Guid connectionId, IEnumerable<KeyValuePair<String, String>> settings);

        #endregion (19) UpdateConnectionById

        #region (20) UpdateNodeName

        /// <summary>
        /// The only update keyed by a service address string rather than by a location or a Guid.
        /// </summary>
        [OperationContract(IsOneWay = true)]
        void UpdateNodeName(String serviceAddress, String name);

        #endregion (20) UpdateNodeName

        #region (21) UpdateInstrument

        [OperationContract(IsOneWay = true)]
        void UpdateInstrument(Int32 location, IEnumerable<KeyValuePair<String, String>> settings);

        #endregion (21) UpdateInstrument

        #region (22) UpdateInstrumentById

        [OperationContract(IsOneWay = true)]
        void UpdateInstrumentById(Guid instrumentId, IEnumerable<KeyValuePair<String, String>> settings);

        #endregion (22) UpdateInstrumentById

        #region (23) UpdateInstrumentClock

        /// <summary>
        /// DateTimeOffset carries the UTC offset along with the time, and time may be left null.
        /// </summary>
        [OperationContract(IsOneWay = true)]
        void UpdateInstrumentClock(Int32 location, DateTimeOffset? time = null);

        #endregion (23) UpdateInstrumentClock

        #region (24) UpdateInstrumentClockById

        [OperationContract(IsOneWay = true)]
        void UpdateInstrumentClockById(Guid instrumentId, DateTimeOffset? time = null);

        #endregion (24) UpdateInstrumentClockById
    }
}
