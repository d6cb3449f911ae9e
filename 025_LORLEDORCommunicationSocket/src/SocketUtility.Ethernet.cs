/*
 * Copies a dynamically typed ethernet object's connection state and address settings into a
 * dictionary under fixed lowercase keys.
 */
using System.Collections.Generic;
using System.Net.NetworkInformation;

namespace LORLEDOR.Communication.Socket
{
    public partial class SocketUtility
    {
        #region NetworkConfigurationApi

        private Dictionary<string, object> GetEthernetDictionary(dynamic ethernet)
        {
            // Null input yields null, not an empty dictionary, so callers must check.
            if (ethernet == null)
                return null;

            var ethernetDictionary = new Dictionary<string, object>();
            // Members bind at run time, so values keep the source object's types.
            ethernetDictionary.Add("connected", ethernet.connected);
            ethernetDictionary.Add("ip", ethernet.ip);
            ethernetDictionary.Add("subnet", ethernet.subnet);
            ethernetDictionary.Add("gateway", ethernet.gateway);

            return ethernetDictionary;
        }
    #endregion NetworkConfigurationApi
    }
}
