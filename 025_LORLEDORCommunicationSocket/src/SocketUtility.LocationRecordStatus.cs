/*
 * Copies a fixed set of fields from dynamic location and record-status objects into string-keyed
 * dictionaries, and each helper returns null when given null.
 */
using System.Collections.Generic;

namespace LORLEDOR.Communication.Socket
{
    public partial class SocketUtility
    {
        private Dictionary<string, dynamic> GetLocationDictionary(dynamic location)
        {
            if (location == null) return null;
            Dictionary<string, dynamic> locationDetails = new Dictionary<string, dynamic>();
            // Keys are added fresh to a new dictionary, so Add cannot hit a duplicate;
            // locationNumber is stored under the spaced key "location number".
            locationDetails.Add("id", location.id);
            locationDetails.Add("location number", location.locationNumber);
            locationDetails.Add("name", location.name);
            locationDetails.Add("type", location.type);

            return locationDetails;

        }
        private Dictionary<string, dynamic> GetRecordStatus(dynamic recordStatus)
        {
            if (recordStatus == null) return null;
            Dictionary<string, dynamic> recordStatusDetails = new Dictionary<string, dynamic>();
            // Each value keeps whatever runtime type the source member carries.
            recordStatusDetails.Add("flow", recordStatus.flow);
            recordStatusDetails.Add("laser", recordStatus.laser);
            recordStatusDetails.Add("service", recordStatus.service);
            recordStatusDetails.Add("alarm", recordStatus.alarm);
            recordStatusDetails.Add("warning", recordStatus.warning);
            return recordStatusDetails;

        }
        
    }
}
