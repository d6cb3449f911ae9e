/*
 * Converts a dynamic instrument status object into a dictionary with one entry per error category,
 * each value built by its own helper.
 */
using System.Collections.Generic;
using System.Xml.Serialization;

namespace LORLEDOR.Communication.Socket
{
    public partial class SocketUtility
    {
        private Dictionary<string, object> GetInstrumentStatusDictionary(dynamic instrumentStatus) {
            // A null status returns null, not an empty dictionary, so callers must check for null.
            if (instrumentStatus == null) {
                return null;
            }
            // Members are bound at run time, so a status object missing any of these five members
            // throws when its line runs.
            Dictionary<string, object> data = new Dictionary<string, object>();
            //Flow GetInstrumentStatus
            data.Add("flowError", GetFlowErrorDictionary(instrumentStatus.flowError));
            //Laser GetInstrumentStatus
            data.Add("laserError", GetLaserErrorDictionary(instrumentStatus.laserError));
            //Photoamp GetInstrumentStatus
            data.Add("photoampError", GetPhotoampErrorDictionary(instrumentStatus.photoampError));
            //Service GetInstrumentStatus
            data.Add("serviceError", GetServiceErrorDictionary(instrumentStatus.serviceError));
            //Hardware GetInstrumentStatus
            data.Add("instrumentError", GetInstrumentErrorDictionary(instrumentStatus.instrumentError));
            return data;
        }
    }
}
