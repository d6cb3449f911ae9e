using ApexZDriver.Communication;
using ApexZDriver.v200.Concretes;
using ApexZDriver.v210;

namespace LORLEDOR.Communication.Socket.Concretes
{
    /// <summary>
    /// Translator for 2.1 instruments; overrides the 2.0 translator so samples and status changes
    /// raise this class's own events.
    /// </summary>
    public partial class ApexZDriverTranslator_v210 : ApexZDriverTranslator_v200
    {
		private ApexZInstrument             instrument;

		#region -------------------- overrides --------------------

		/// <summary>
		/// load all the settings based on instrument
		/// </summary>
		public override void LoadSettings(IApexZInstrumentBase instrument, int timeoutAdjustment)
		{
			// Only a 2.1 ApexZInstrument is accepted; any other connection type throws before any
			// field or driver is replaced.
			if (!(instrument is ApexZInstrument i))
			{
				throw new System.ArgumentException("Invalid instrument connection version given to this ApexZ driver translator");
			}

			this.instrument = i; //track the instrument that we are talking about
			this.ApexZDriver = new DriverApexZ_210(this.instrument, timeoutAdjustment);

			this.instrument.OnNewData							+= ApexZInstrumentOnOnNewData;
			this.instrument.OnNewStatus						    += OnNotifyNewStatusChange;
		}


		/// <summary>
		/// the 2 ways of communication, from the status event in the base and the new sample
		/// back into our communication manager and to the outside world
		/// </summary>
		public override event NewSampleEvent OnNewSample;
		public override event NewStatusChangedEvent OnStatusChanged;

		public override void Dispose()
		{
			// Unhooks through a local copy so the handlers added in LoadSettings are removed from
			// the same instance that was subscribed.
			var i = this.instrument; 
			if (i != null) 
			{ 
				i.OnNewData						-= ApexZInstrumentOnOnNewData;
				i.OnNewStatus						-= OnNotifyNewStatusChange; 
			}

			this.instrument = null;
			this.ApexZDriver	= null;
		}

		protected override void ApexZInstrumentOnOnNewData(SimplifiedSample data)
		{
			// Nothing is converted or raised when no one subscribes.
			OnNewSample?.Invoke(utility.GetDeviceRecordFromRaw(data));
		}

		protected override void OnNotifyNewStatusChange(Status status)
		{
			OnStatusChanged?.Invoke(utility.GetStatusDictionary(status));
		}
		#endregion
	}
}
