using DortaTra.Database.Statuses;
using DortaTra.DataStructures.Statuses;

namespace DortaTra.WebServer.ExpressWrapper.Services.Status
{
	/// <summary>
	/// A wrapper for basic status operations.
	/// </summary>
	public partial class ExpressStatusServicesWrapper : IExpressStatusServicesWrapper
	{
		/// <summary>
		/// Gets the alarm group statuses.
		/// </summary>
		/// <value>
		/// The alarm group statuses.
		/// </value>
		public CurrentAlarmGroupStatusCollection AlarmGroupStatuses
		{
			get { return StatusServices.AlarmGroupStatuses; }
		}

		/// <summary>
		/// Gets the status of all states.
		/// </summary>
		/// <value>
		/// The status all states.
		/// </value>
		public ReadOnlyCurrentStateStatusCollection AllStateStatuses
		{
			get { return StatusServices.AllStateStatuses; }
		}

		/// <summary>
		/// Gets the real time instrument statuses.
		/// </summary>
		/// <value>
		/// The real time instrument statuses.
		/// </value>
		public CurrentRealTimeInstrumentStatusCollection RealTimeInstrumentStatuses
		{
			get { return StatusServices.RealTimeInstrumentStatuses; }
		}

		/// <summary>
		/// Gets the system status.
		/// </summary>
		/// <value>
		/// The system status.
		/// </value>
		public CurrentSystemStatus SystemStatus
		{
			get { return StatusServices.SystemStatus; }
		}
	}
}
