/*
 * Turns a dynamic status object into a string-keyed dictionary, copying the time and running state
 * as they are and handing each subsystem's status to its own helper for a nested value.
 */
using System.Collections.Generic;


namespace LORLEDOR.Communication.Socket
{
    public partial class SocketUtility
    {
        public Dictionary<string, object> GetStatusDictionary(dynamic status)
        {
            // A null status gives null, not an empty dictionary, so callers must check for it.
            if (status == null)
            {
                return null;
            }

            Dictionary<string, object> keyValuePairs = new Dictionary<string, object>();
            // Members of the dynamic object are looked up at run time, so a missing member fails
            // only when this line runs.
            keyValuePairs.Add("time", status.time);
            keyValuePairs.Add("runningState", status.runningState);
            keyValuePairs.Add("FlowStatus", GetFlowStatusDictionary(status.flowStatus));
            keyValuePairs.Add("LaserStatus", GetLaserStatusDictionary(status.laserStatus));
            keyValuePairs.Add("PhotoampStatus", GetPhotoAmpStatus(status.photoampStatus));
            keyValuePairs.Add("PowerStatus", GetPowerStatusDictionary(status.powerStatus));
            keyValuePairs.Add("ComStatus", GetCommStatusDictionary(status.commStatus));
            keyValuePairs.Add("LinuxStatus", GetLinuxStatusDictionary(status.linuxStatus));
            keyValuePairs.Add("InstrumentStatus", GetInstrumentStatusDictionary(status.instrumentStatus));
            return keyValuePairs;
        }
    }
}
