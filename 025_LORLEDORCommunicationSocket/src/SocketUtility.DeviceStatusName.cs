/*
 * Turns dynamically typed raw data into typed structures: one method copies five boolean flags
 * from a sample's recordStatus into a DeviceStatus list, the other copies a name's first and last
 * members into a dictionary. Members are bound at run time, so shape errors surface only when
 * called.
 */
using System.Collections.Generic;
using LORLEDOR.DataStructures;

namespace LORLEDOR.Communication.Socket
{
    public partial class SocketUtility
    {
        
        private DeviceStatus GetDeviceStatusFromRaw(dynamic sample)
        {
            DeviceStatus status = new DeviceStatus()
            {
                StatusList = new List<KeyValuePair<string, bool>>()
            };

            // Entries keep insertion order: flow, laser, service, alarm, warning. Each value must
            // convert to bool or the dynamic call fails at run time.
            var leftFlow=new KeyValuePair<string, bool>("flow", sample.recordStatus.flow);
            status.StatusList.Add(leftFlow);

            var leftLaser = new KeyValuePair<string, bool>("laser", sample.recordStatus.laser);
            status.StatusList.Add(leftLaser);

            var serviceStatus = new KeyValuePair<string, bool>("service", sample.recordStatus.service);
            status.StatusList.Add(serviceStatus);

            var alarmStatus = new KeyValuePair<string, bool>("alarm", sample.recordStatus.alarm);
            status.StatusList.Add(alarmStatus);

            var warningStatus = new KeyValuePair<string, bool>("warning", sample.recordStatus.warning);
            status.StatusList.Add(warningStatus);

            return status;
        }

        public Dictionary<string,dynamic> GetNameDictionary(dynamic name)
        {
            // A null name yields null, not an empty dictionary, so callers must check.
            if (name==null)
            {
                return null;
            }
            Dictionary<string, dynamic> nameDictionary = new Dictionary<string, dynamic>();
            // Values are stored as dynamic without conversion.
            nameDictionary.Add("first", name.first);
            nameDictionary.Add("last", name.last);
            return nameDictionary;
        }
    }
}
