/*
 * Turns a dynamic sample-settings object into a dictionary of four labelled timing values, or
 * returns null when no settings are given.
 */
using System.Collections.Generic;

namespace LORLEDOR.Communication.Socket
{
    public partial class SocketUtility
    {

        /// <summary>
        /// Members are resolved at runtime through dynamic binding, so a missing member throws only
        /// when this runs.
        /// </summary>
        private Dictionary<string, object> GetSampleParamsDictionary(dynamic sampleSettings)
        {
            // Callers must check for null, since empty settings are not returned as an empty
            // dictionary.
            if (sampleSettings == null)
            {
                return null;
            }
            else
            {
                Dictionary<string, object> samples = new Dictionary<string, object>();
                samples.Add("Sample Time", sampleSettings.sampleTime);
                samples.Add("Initial Delay", sampleSettings.sampleDelay);
                samples.Add("Hold Time", sampleSettings.sampleHold);
                samples.Add("Sample Cycle", sampleSettings.sampleCycles);

                return samples;
            }
        }
    }
}
