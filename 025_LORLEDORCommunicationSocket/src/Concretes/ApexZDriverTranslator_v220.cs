/*
 * Binds a version-matched instrument connection to a new driver and routes the instrument's data
 * and status events into handlers inherited from the v210 translator. LoadSettings must run before
 * use. Dispose detaches those same handlers and clears both references.
 */
using ApexZDriver.v200.Concretes;
using ApexZDriver.v220;
using System;

namespace LORLEDOR.Communication.Socket.Concretes
{
    public class ApexZDriverTranslator_v220 : ApexZDriverTranslator_v210
    {
        ApexZInstrument instrument;

        public override void LoadSettings(ApexZDriver.Communication.IApexZInstrumentBase instrument, int timeoutAdjustment)
        {
            ApexZInstrument i = instrument as ApexZInstrument;
            // The as-cast yields null for any other connection type, so a wrong version fails here
            // before any field or subscription changes.
            if (i == null)
            {
                throw new ArgumentException("Invalid instrument connection version given to this ApexZ driver translator");
            }

            this.instrument = i;

            this.ApexZDriver = new DriverApexZ_220(this.instrument, timeoutAdjustment);

            this.instrument.OnNewData += ApexZInstrumentOnOnNewData;
            this.instrument.OnNewStatus += OnNotifyNewStatusChange;
        }

        public override void Dispose()
        {
            ApexZInstrument i = this.instrument;
            if (i != null)
            {
                i.OnNewData -= ApexZInstrumentOnOnNewData;
                i.OnNewStatus -= OnNotifyNewStatusChange;
            }

            this.instrument = null;
            this.ApexZDriver = null;
        }
    }
}
