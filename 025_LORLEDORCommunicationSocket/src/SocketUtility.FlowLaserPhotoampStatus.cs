/*
 * Copies chosen members of three dynamic status objects (flow, laser, photoamp) into string-keyed
 * dictionaries, one per status, giving null when the status object is null.
 */
using System.Collections.Generic;
using System.Net.Sockets;
using System.Runtime.Serialization.Json;
using LORLEDOR.Communication.Socket;
namespace LORLEDOR.Communication.Socket
{
    public partial class SocketUtility
    {
        /// <summary>
        /// Each key matches the name of the member it reads, so the dictionary mirrors the source's
        /// field names.
        /// </summary>
        private Dictionary<string, object> GetFlowStatusDictionary(dynamic flowStatus)
        {
            // Null input gives null, not an empty dictionary, so callers must check before use.
            if (flowStatus == null) return null;
            Dictionary<string, object> retFlowStatusDic = new Dictionary<string, object>();
            // Member access on dynamic is bound at run time, so a source lacking flowRate fails
            // here rather than at compile time.
            retFlowStatusDic.Add("flowRate", flowStatus.flowRate);
            return retFlowStatusDic;
        }

        private Dictionary<string, object> GetLaserStatusDictionary(dynamic laserStatus)
        {
            if (laserStatus == null) return null;
            Dictionary<string, object> retLaserStatusDic = new Dictionary<string, object>();
            retLaserStatusDic.Add("laserPower", laserStatus.laserPower);
            retLaserStatusDic.Add("laserCurrent", laserStatus.laserCurrent);
            retLaserStatusDic.Add("laserSupply", laserStatus.laserSupply);
            return retLaserStatusDic;
        }

        private Dictionary<string, object> GetPhotoAmpStatus(dynamic photoampStatus)
        {
            if (photoampStatus == null) return null;
            Dictionary<string, object> retPhotoampStatuDic = new Dictionary<string, object>();
            // The keys are fixed and distinct, so Add never meets a duplicate key.
            retPhotoampStatuDic.Add("photoampSupply", photoampStatus.photoampSupply);
            retPhotoampStatuDic.Add("photoampBackground", photoampStatus.photoampBackground);
            retPhotoampStatuDic.Add("photoampHealth", photoampStatus.photoampHealth);
            return retPhotoampStatuDic;
        }
    }
}
