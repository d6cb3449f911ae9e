/*
 * Declares the contract a client implements to receive pushed device records and service messages,
 * and the subscription shape that clients hand to the host service. Both callback operations are
 * one-way, so the service does not wait for the client to handle them.
 */
using LORLEDOR.Communication;
using LORLEDOR.DataStructures;
using System;
using System.Collections.Generic;
using System.ServiceModel;

namespace LORLEDOR.Service
{
    /// <summary>
    /// Known types let the data contract serializer send concrete classes such as DeviceRecord and
    /// ServiceMessage where the operations declare only interface parameters.
    /// </summary>
    [ServiceKnownType(typeof(ChannelRecord))]
    [ServiceKnownType(typeof(ChannelSettings))]
    [ServiceKnownType(typeof(Command))]
    [ServiceKnownType(typeof(Cache.Instrument.Setting.Connection))]
    [ServiceKnownType(typeof(ConnectionStructure))]
    [ServiceKnownType(typeof(Core.DataQuality))]
    [ServiceKnownType(typeof(DeviceSetting))]
    [ServiceKnownType(typeof(DeviceSettings))]
    [ServiceKnownType(typeof(DeviceStatus))]
    [ServiceKnownType(typeof(ApexZDeviceStatus))]
    [ServiceKnownType(typeof(DeviceRecord))]
    [ServiceKnownType(typeof(InstrumentStructure))]
    [ServiceKnownType(typeof(InstrumentSubscription))]
    [ServiceKnownType(typeof(List<ChannelSettings>))]
    [ServiceKnownType(typeof(List<DeviceSetting>))]
    [ServiceKnownType(typeof(List<InstrumentStructure>))]
    [ServiceKnownType(typeof(List<KeyValuePair<string, string>>))]
    [ServiceKnownType(typeof(ServiceMessage))]
    public interface IInstrumentServiceCallback
    {
        #region DataReceived

        [OperationContract(IsOneWay = true)]
        void DataReceived(string nodeName, IDeviceRecord record);

        #endregion DataReceived

        #region MessageReceived

        [OperationContract(IsOneWay = true)]
        void MessageReceived(String nodeName, IServiceMessage message);

        #endregion MessageReceived
    }

    #region Subscription Interface

    public interface IInstrumentSubscription
    {
        #region Properties

        String ComPort { get; }

        Core.ConnectionTypes ConnectionType { get; }

        String IPAddress { get; }

        Int32 LocationNumber { get; }

        Int32 ModbusAddress { get; }

        String NodeName { get; }

        String Port { get; }

        /// <summary>
        /// The only member with a setter, so the wrapped callback channel can be attached after the
        /// rest of the subscription exists.
        /// </summary>
        ServiceClient<IInstrumentServiceCallback> Callback { get; set; }

        Object SubscriberId { get; }

        #endregion Properties

        #region Methods

        /// <summary>
        /// Gives an identity Guid for the subscription; InstrumentSubscription shows the text it is
        /// derived from.
        /// </summary>
        Guid GetHash();

        String ToString();

        #endregion Methods
    }

    #endregion Subscription Interface
}
