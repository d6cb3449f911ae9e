/*
 * Converts a dynamic communication-status object into nested string-keyed dictionaries, with one
 * entry per link type. Null at the top level or for serial yields null rather than an empty
 * dictionary.
 */
using LORLEDOR.DataStructures;
using System.Collections.Generic;
using System.Net.Sockets;

namespace LORLEDOR.Communication.Socket
{
    public partial class SocketUtility
    {
        private Dictionary<string, object> GetCommStatusDictionary(dynamic commStatus)
        {
            if (commStatus == null)
                return null;

            var status = new Dictionary<string, object>();
            // Members are read through dynamic binding, so a name the object lacks is caught only
            // at run time.
            status.Add("serial", GetSerialDictionary(commStatus.serial));
            status.Add("ethernet", GetEthernetDictionary(commStatus.ethernet));
            status.Add("wifi", GetWifiDictionary(commStatus.wifi));
            status.Add("usb", GetUSBDictionary(commStatus.usb));
            status.Add("bluetooth", GetBluetoothDictionary(commStatus.bluetooth));
            return status;
        }

        private Dictionary<string, object> GetSerialDictionary(dynamic serial)
        {
            if (serial == null)
                return null;

            var result = new Dictionary<string, object>();
            // Stores the value as it comes, with no conversion to bool.
            result.Add("connected", serial.connected);
            return result;
        }
    }
}
