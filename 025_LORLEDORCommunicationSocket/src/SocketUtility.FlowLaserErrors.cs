/*
 * Copies fixed members of dynamically typed flow-error and laser-error objects into string-keyed
 * dictionaries, returning null when the object is null. Values stay dynamic and are not converted.
 */
using System.Collections.Generic;

namespace LORLEDOR.Communication.Socket
{
    public partial class SocketUtility
    {
        private Dictionary<string, dynamic> GetFlowErrorDictionary(dynamic flowError)
        {
            if (flowError == null)
                return null;
            Dictionary<string, dynamic> dict = new Dictionary<string, dynamic>();
            // Each key matches the member name read on the same line, so renaming one without the
            // other makes the two diverge.
            dict.Add("all", flowError.all);
            dict.Add("badFlow", flowError.badFlow);
            dict.Add("noFlow", flowError.noFlow);
            return dict;
        }

        private Dictionary<string, dynamic> GetLaserErrorDictionary(dynamic laserError)
        {
            if (laserError == null)
                return null;

            Dictionary<string, dynamic> dict = new Dictionary<string, dynamic>();
            // Laser errors use five keys, flow errors three; both include "all".
            dict.Add("all", laserError.all);
            dict.Add("laserCurrent", laserError.laserCurrent);
            dict.Add("laserPower", laserError.laserPower);
            dict.Add("laserSupply", laserError.laserSupply);
            dict.Add("laserLife", laserError.laserLife);
            return dict;
        }
    }
}
