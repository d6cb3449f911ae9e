/*
 * Copies the main, sib and power members of a dynamic firmware object into a string-keyed
 * dictionary, resolving each member at runtime.
 */
using System.Collections.Generic;

namespace LORLEDOR.Communication.Socket
{
    public partial class SocketUtility
    {
        private Dictionary<string, object> GetFirmwareDictionary(dynamic firmware)
        {
            // A null input yields null, not an empty dictionary, so callers must check for null.
            if (firmware == null) return null;
            Dictionary<string, object> info = new Dictionary<string, object>();
            info.Add("main", firmware.main);
            info.Add("sib", firmware.sib);
            info.Add("power", firmware.power);

            return info;
        }
    }
}
