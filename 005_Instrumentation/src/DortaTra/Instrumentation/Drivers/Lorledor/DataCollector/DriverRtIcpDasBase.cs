using System;
using System.Collections.Generic;
using System.Linq;
using DortaTra.Database;
using DortaTra.Database.DataSets;

namespace DortaTra.Instrumentation.Drivers.Lorledor.DataCollector
{
    /// <summary>
    /// Shared settings sync, instrument id and clock handling for the ICP DAS module drivers.
    /// </summary>
    public abstract class DriverRtIcpDasBase : DriverRtDataCollectorBase
    {
        /// <summary>
        /// Minimum sample time (seconds).
        /// </summary>
        public const int ParamSampleTimeMin = 10;

        public override void CheckForUpdatedSettings()
        {
            if (InstrumentPoint == null) return;

            IList<KeyValuePair<string, string>> settings = new List<KeyValuePair<string, string>>();

            var rebuildInstrument = false;

            // I realize we're after SampleTime some other odd way in DriverRtDataCollectorBase too, but we have to at this point, too.
            m_SampleTime = int.Parse(DriverConfig.Parameters.get_Param(ParamSampleTimeKey));
            if (m_SampleTime != InstrumentPoint.Structure.Settings.SampleTime)
                settings.Add((new KeyValuePair<string, string>(SampleTimeSettingKey, m_SampleTime.ToString())));

            // A changed address requires a rebuild instead of a settings change. The rebuild
            // replaces any pending sample time change too.
            if (InstrumentContactConfig.InstrumentAddress != int.Parse(InstrumentPoint.Structure.Settings.SlaveAddress))
            {
                settings.Add((new KeyValuePair<string, string>(SlaveAddressSettingKey, InstrumentContactConfig.InstrumentAddress.ToString())));
                rebuildInstrument = true;
            }

            if (settings.Count <= 0) return;

            if (rebuildInstrument)
                RebuildInstrument();
            else
                InstrumentPoint.ChangeSettings(settings);
        }

        /// <summary>
        /// Joins the digits of the model name with the location id. For example, model "I-7017" at
        /// location 3 gives 7017 * 10 + 3 = 70173. A location id of 10 or more overlaps the last
        /// digit.
        /// </summary>
        public override int GetInstrumentId()
        {
            // Take device type from name - strip off artifacts, convert to int.
            var id = 0;
            foreach (var c in m_sModelName)
                if (char.IsDigit(c))
                    id = id*10 + (int)char.GetNumericValue(c);
            // Next, we add location id.
            id = id*10 + m_cfgContact.LocationID;
            return id;
        }

        /// <summary>
        /// Updates the clock on the Dcon card to match the provided string representing an offset.
        /// If no value is provided, the system's current time will be used..
        /// </summary>
        /// <param name="timeOffset">The time offset that should be provided. (Converts to a DateTimeOffset)</param>
        /// <returns>True if successful, otherwise false.</returns>
        public override bool UpdateClock(string timeOffset = null)
        {
            var didUpdate = false;

            try
            {
                // A null or empty offset syncs to system time. An offset that cannot be parsed
                // leaves the clock unchanged and returns false.
                if (String.IsNullOrEmpty(timeOffset))
                    didUpdate = InstrumentPoint.UpdateClock();
                else
                {
                    DateTimeOffset parsedTimeOffset;
                    if (DateTimeOffset.TryParse(timeOffset, out parsedTimeOffset))
                        didUpdate = InstrumentPoint.UpdateClock(parsedTimeOffset);
                }
            }
            catch (Exception ex)
            {
                Database.Database.LogServices.Write(Logging.LogEntryType.Error, "There was a problem updating the DCon device clock:\r\n" + ex.Message, false);
            }

            return didUpdate;
        }
    }
}
