using System;

using ApexZDriver.Communication;
using ApexZDriver.v200.Concretes;

namespace LORLEDOR.Communication.Socket.Concretes
{
    /// <summary>
    /// ApexZ driver for v2.x (2.0) drivers
    /// </summary>
    public partial class ApexZDriverTranslator_v200 : ApexZDriverTranslator_v101
    {
        public override void LoadSettings(IApexZInstrumentBase instrument, int timeoutAdjustment)
        {
            // Only a v2.0 instrument is accepted; any other version, or null, throws before any
            // field is touched, so a failed call leaves the previous connection in place.
            if(!(instrument is ApexZDriver.v200.ApexZInstrument i))
                throw new ArgumentException("Invalid instrument connection version given to this ApexZ driver translator");

            this.instrument = i;

            // The driver is built from the stored v2.0 instrument, so it shares the connection
            // whose events are subscribed below.
            ApexZDriver = new DriverApexZ_200(this.instrument, timeoutAdjustment);

            this.instrument.OnNewData += ApexZInstrumentOnOnNewData;
            this.instrument.OnNewStatus += OnNotifyNewStatusChange;
        }

        private ApexZDriver.v200.ApexZInstrument instrument;
        public override void Dispose()
        {
            // Dispose may run before LoadSettings or twice; the null check skips unsubscribing
            // then.
            if (instrument != null)
            {
                // Unsubscribing stops the instrument holding this translator alive and firing into
                // it after release.
                instrument.OnNewData -= ApexZInstrumentOnOnNewData;
                instrument.OnNewStatus -= OnNotifyNewStatusChange;
            }
            instrument = null;
            ApexZDriver = null;
        }

        public override event NewSampleEvent OnNewSample;
        public override event NewStatusChangedEvent OnStatusChanged;

        /// <summary>
        /// Translate from the connected instrument to the equivalent dictionary entries to match the socket
        /// communications
        /// </summary>
        /// <param name="data">Incoming data to translate</param>
        protected virtual void ApexZInstrumentOnOnNewData(SimplifiedSample data)
        {
            // No listeners means the sample is dropped without conversion.
            OnNewSample?.Invoke(utility.GetDeviceRecordFromRaw(data));
        }

        /// <summary>
        /// Dispatch for notification latch - notify responding clients that there's a status change
        /// </summary>
        /// <param name="status">ApexZ Status</param>
        protected virtual void OnNotifyNewStatusChange(Status status)
        {
            OnStatusChanged?.Invoke(utility.GetStatusDictionary(status));
        }
    }
}
