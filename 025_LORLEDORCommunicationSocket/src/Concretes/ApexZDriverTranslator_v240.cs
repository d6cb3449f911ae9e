/*
 * Specializes the v230 translator for ApexZ v240 instruments. LoadSettings stores the v240
 * instrument, wraps it in a DriverApexZ_240 driver with the timeout adjustment, and hooks the
 * inherited data and status handlers to its events. Dispose unhooks those handlers from the same
 * stored instrument, then clears the instrument and the driver.
 */
using LORLEDOR.Communication.Socket.Interfaces;
using ApexZDriver.v200.Concretes;
using System;

namespace LORLEDOR.Communication.Socket.Concretes
{
    public class ApexZDriverTranslator_v240 : ApexZDriverTranslator_v230
    {
        private ApexZDriver.v240.ApexZInstrument instrument;

        /// <summary>Loads the settings.</summary>
        /// <param name="instrument">The instrument.</param>
        /// <param name="timeoutAdjustment">The timeout adjustment.</param>
        public override void LoadSettings(ApexZDriver.Communication.IApexZInstrumentBase instrument, int timeoutAdjustment)
        {
            // Any other instrument type, and null, fails the pattern match, so this throws before
            // any field changes.
            if (!(instrument is ApexZDriver.v240.ApexZInstrument version)) throw new ArgumentException("Invalid instrument connection version given to this ApexZ driver translator");
            this.instrument = version;

            this.ApexZDriver = new DriverApexZ_240(this.instrument, timeoutAdjustment);

            this.instrument.OnNewData += this.ApexZInstrumentOnOnNewData;
            this.instrument.OnNewStatus += this.OnNotifyNewStatusChange;
        }

        /// <summary>
        /// Performs application-defined tasks associated with freeing, releasing, or resetting unmanaged resources.
        /// </summary>
        public override void Dispose()
        {
            // Copying the field means the null check and both unsubscriptions use the same
            // reference; an unloaded translator skips straight to the clears.
            var version = this.instrument;
            if (version != null)
            {
                version.OnNewData -= this.ApexZInstrumentOnOnNewData;
                version.OnNewStatus -= this.OnNotifyNewStatusChange;
            }

            this.instrument = null;
            this.ApexZDriver = null;
        }
    }
}
