/*
 * Supplies Dcon connections with default instrument settings chosen by the driver type of each
 * instrument contact, on top of the shared data collector connection behaviour.
 */
using System.Collections.Generic;
using DortaTra.DataStructures.Instrumentation.IO;
using DortaTra.Instrumentation.Drivers.Lorledor.DataCollector;
using DortaTra.Database;
using DortaTra.DataStructures.Instrumentation.Drivers;

namespace DortaTra.Instrumentation.IO.DataCollector
{
    /// <summary>
    /// base class for a Dcon connection
    /// </summary>
    public abstract class IoConnDconBase : IoConnDataCollectorBase
    {
        #region Protected Constants

        /// <summary>
        /// The Ethernet and serial Dcon connections send these keys and defaults when they create
        /// their connection point: watchdog broadcast enabled, frequency 10.
        /// </summary>
        protected const string WatchDogHostOkayFrequencySettingKey = "HOST OK FREQUENCY";
        protected const string WatchDogEnabledSettingKey = "HOST OK BROADCAST ENABLED";
        protected const int DefaultWatchDogHostOKFrequency = 10;
        protected const bool DefaultWatchDogEnabled = true;

        #endregion Protected Constants

        #region Constructors

        protected IoConnDconBase(ConfigConn cfgConn) : base(cfgConn)
        {
        }

        protected override IEnumerable<KeyValuePair<string, string>> GetDefaultInstrumentSettings(ConfigInstrumentContact instrumentContactConfig)
        {
            var instrumentSettings = new List<KeyValuePair<string, string>>();
            // Looks up the driver configuration by the contact's DriverID; when that is null, the
            // method returns null instead of a list.
            var driverConfiguration = DriverServices.Drivers[instrumentContactConfig.DriverID];
            if (driverConfiguration == null)
            {
                return null;
            }

            // Only the 7017 and 7045 driver types add settings, built from the contact's
            // InstrumentAddress; any other type yields an empty list.
            switch (driverConfiguration.DriverType.ID)
            {
                case DriverTypeID.RtIcpDas7017:
                    instrumentSettings.AddRange(DriverRtIcpDas7017.GetDefaultSettings(instrumentContactConfig.InstrumentAddress));
                    break;
                case DriverTypeID.RtIcpDas7045:
                    instrumentSettings.AddRange(DriverRtIcpDas7045.GetDefaultSettings(instrumentContactConfig.InstrumentAddress));
                    break;
            }
            return instrumentSettings;
        }

        #endregion Constructors
    }
}
