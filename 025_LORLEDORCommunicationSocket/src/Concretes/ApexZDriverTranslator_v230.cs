/*
 * Does the same wiring as the v220 translator, but with the v230 instrument and driver.
 * LoadSettings checks the connection, builds the driver with the caller's timeout adjustment and
 * subscribes the inherited handlers. Dispose detaches them.
 */
using ApexZDriver.v200.Concretes;
using ApexZDriver.v230;
using System;

namespace LORLEDOR.Communication.Socket.Concretes
{
    public class ApexZDriverTranslator_v230 : ApexZDriverTranslator_v220
    {
        ApexZInstrument instrument;

        public override void LoadSettings(ApexZDriver.Communication.IApexZInstrumentBase instrument, int timeoutAdjustment)
        {
            ApexZInstrument i = instrument as ApexZInstrument;
            if (i == null)
            {
                throw new ArgumentException("Invalid instrument connection version given to this ApexZ driver translator");
            }

            // This class keeps its own instrument field. The private field of the v220 base is a
            // separate field and is not set by this override.
            this.instrument = i;

            this.ApexZDriver = new DriverApexZ_230(this.instrument, timeoutAdjustment);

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
