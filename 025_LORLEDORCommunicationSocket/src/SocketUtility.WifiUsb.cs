/*
 * Copies the Wi-Fi and USB status members of a dynamic object into string-keyed dictionaries,
 * returning null when that object is null.
 */
using System.Collections.Generic;

namespace LORLEDOR.Communication.Socket
{
    public partial class SocketUtility
    {
        Dictionary<string, object> GetWifiDictionary(dynamic wifi)
        {
            // A missing section gives null, not an empty dictionary.
            if (wifi == null)
            {
                return null;
            }
            var result = new Dictionary<string, object>();

            // Members are bound at run time, so a missing member fails here rather than at compile
            // time.
            result.Add("connected", wifi.connected);
            result.Add("ssid", wifi.ssid);
            result.Add("signalStrength", wifi.signalStrength);
            result.Add("ip", wifi.ip);
            result.Add("subnet", wifi.subnet);
            result.Add("gateway", wifi.gateway);

            return result;
        }
        Dictionary<string, object> GetUSBDictionary(dynamic usb)
        {
            if (usb == null)
            {
                return null;
            }
            var result = new Dictionary<string, object>();

            // USB status carries only these two keys.
            result.Add("connected", usb.connected);
            result.Add("type", usb.type);

            return result;
        }
    }
}
