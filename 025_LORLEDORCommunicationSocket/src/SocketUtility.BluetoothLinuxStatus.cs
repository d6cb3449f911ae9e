/*
 * Copies selected members of dynamic Bluetooth and Linux status objects into string-keyed
 * dictionaries. A null input gives null, not an empty dictionary. The Linux dictionary nests the
 * firmware entry built by GetFirmwareDictionary.
 */
using System.Collections.Generic;
using System.Net.NetworkInformation;
using System.Runtime.CompilerServices;

namespace LORLEDOR.Communication.Socket
{
    public partial class SocketUtility
    {
        private Dictionary<string, object> GetBluetoothDictionary(dynamic bluetooth) {
            if (bluetooth == null) {
                return null;
            }
            Dictionary<string, object> r = new Dictionary<string, object>();
            r.Add("connected", bluetooth.connected);
            return r;
        }
        private Dictionary<string, object> GetLinuxStatusDictionary(dynamic linuxStatus) {
            if (linuxStatus == null) {
                return null;
            }
            Dictionary<string, object> res = new Dictionary<string, object>();
            res.Add("cpuLoad", linuxStatus.cpuLoad);
            res.Add("mem", linuxStatus.mem);
            res.Add("diskRemaining", linuxStatus.diskRemaining);
            // The firmware value is stored as a nested dictionary instead of the raw dynamic
            // object.
            res.Add("firmware", GetFirmwareDictionary(linuxStatus.firmware));
            return res;
        }
    }
}
