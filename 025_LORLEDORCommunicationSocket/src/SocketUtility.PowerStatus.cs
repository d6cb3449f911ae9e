/*
 * Copies seven AC and battery fields from a power status object of any type into a string-keyed
 * dictionary, and gives null when no status is passed.
 */
using System.Collections.Generic;
using LORLEDOR.DataStructures;
using System.Runtime.Serialization.Json;
using ApexZDriver.v101;
using ApexZDriver.v200;
using ApexZDriver.v210;
using ApexZDriver.v220;
using ApexZDriver.v230;
using ApexZDriver.v240;
using ApexZDriver.Instrument;
using ApexZDriver.Communication;

namespace LORLEDOR.Communication.Socket
{
    public partial class SocketUtility
    {
        /// <summary>
        /// Because the parameter is dynamic, each member is resolved at runtime. Any object that
        /// exposes these seven members works, and reading a member the object lacks throws at
        /// runtime.
        /// </summary>
        private Dictionary<string, object> GetPowerStatusDictionary(dynamic powerStatus) {
            // Null input gives null rather than an empty dictionary, so callers must check for it.
            if (powerStatus == null)
                return null;
            
            Dictionary<string, object> powerStatusDictionary = new Dictionary<string, object>();
            powerStatusDictionary.Add("acPresent", powerStatus.acPresent);
            powerStatusDictionary.Add("batteryCount", powerStatus.batteryCount);
            powerStatusDictionary.Add("batteryFuel", powerStatus.batteryFuel);
            powerStatusDictionary.Add("batteryTimeToCharge", powerStatus.batteryTimeToCharge);
            powerStatusDictionary.Add("batteryTimeToDischarge", powerStatus.batteryTimeToDischarge);
            powerStatusDictionary.Add("batteryChargeCycles", powerStatus.batteryChargeCycles);
            powerStatusDictionary.Add("batteryTemperature", powerStatus.batteryTemperature);

            return powerStatusDictionary;
        }
    }
}
