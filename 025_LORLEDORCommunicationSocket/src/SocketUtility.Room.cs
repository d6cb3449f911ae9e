/*
 * Copies six fields of a dynamically typed room into a dictionary keyed by readable labels, or
 * returns null when no room is given.
 */
using System.Collections.Generic;
using System.Net.Sockets;

namespace LORLEDOR.Communication.Socket
{
    public partial class SocketUtility
    {


        #region GetUnitData
        private Dictionary<string, object> GetRoomDictionary(dynamic room)
        {
            if (room == null)
                return null;

            Dictionary<string, object> rmDict = new Dictionary<string, object>();
            // Members are bound at run time through dynamic, and each key is a spaced label rather
            // than the member name.
            rmDict.Add("area", room.area);
            rmDict.Add("area units", room.areaUnits);
            rmDict.Add("class or grade", room.classOrGrade);
            rmDict.Add("air flow", room.airflow);
            rmDict.Add("room status", room.roomStatus);
            // The roomType value is stored under "standard type", not a room-type key.
            rmDict.Add("standard type", room.roomType);
            return rmDict;
        }


        #endregion
    }
}
