/*
 * A serializable subscription record: connection details travel as data members, the callback
 * stays local, and an identity Guid is computed from the record's text form.
 */
using LORLEDOR.Core;
using System;
using System.Runtime.Serialization;

namespace LORLEDOR.Service
{
    [DataContract]
    public class InstrumentSubscription
        : IInstrumentSubscription
    {
        #region Contract Properties

        [DataMember]
        public string ComPort { get; set; }

        [DataMember]
        public ConnectionTypes ConnectionType { get; set; }

        [DataMember]
        public string IPAddress { get; set; }

        [DataMember]
        public int LocationNumber { get; set; }

        [DataMember]
        public int ModbusAddress { get; set; }

        [DataMember]
        public string NodeName { get; set; }

        [DataMember]
        public string Port { get; set; }

        /// <summary>
        /// Not marked DataMember, so it is left out of serialization and arrives unset on the
        /// receiving side.
        /// </summary>
        public ServiceClient<IInstrumentServiceCallback> Callback { get; set; }

        [DataMember]
        public object SubscriberId { get; set; }

        #endregion Contract Properties

        #region Methods

        public Guid GetHash()
        {
            // The input is the ToString text, so Port and Callback do not affect it; two
            // subscriptions that differ only in Port give the same input.
            return Utility.GetGuid(ToString());
        }

        public override string ToString()
        {
            return string.Format("Location: {0}\r\nModbusAddress: {1}\r\nConnectionType: {2}\r\nIPAddress: {3}\r\nComPort: {4}\r\nNodeName: {5}\r\nScannerId: {6}",
                                 LocationNumber, ModbusAddress, ConnectionType, IPAddress, ComPort, NodeName, SubscriberId);
        }

        #endregion Methods
    }
}
