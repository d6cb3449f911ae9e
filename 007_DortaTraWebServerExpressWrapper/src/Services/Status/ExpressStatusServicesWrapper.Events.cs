using DortaTra.Database.Statuses;
using DortaTra.DataStructures.Statuses;
using System;

namespace DortaTra.WebServer.ExpressWrapper.Services.Status
{
	public partial class ExpressStatusServicesWrapper
	{
		/// <summary>
		/// Occurs when added alarm group status.
		/// </summary>
		public event EventHandler<EventArgsCurrentCompositeStateStatus<CurrentAlarmGroupStatus>> AddedAlarmGroupStatus
		{
			add
			{
				StatusServices.AddedAlarmGroupStatus += value;
			}
			remove
			{
				StatusServices.AddedAlarmGroupStatus -= value;
			}
		}

		/// <summary>
		/// Occurs when added real time instrument status.
		/// </summary>
		public event EventHandler<EventArgsCurrentCompositeStateStatus<CurrentRealTimeInstrumentStatus>> AddedRealTimeInstrumentStatus
		{
			add
			{
				StatusServices.AddedRealTimeInstrumentStatus += value;
			}
			remove
			{
				StatusServices.AddedRealTimeInstrumentStatus -= value;
			}
		}

		/// <summary>
		/// Occurs when added status.
		/// </summary>
		public event EventHandler<EventArgsCurrentCompositeStateStatus<CurrentCompositeStateStatus>> AddedStatus
		{
			add
			{
				StatusServices.AddedStatus += value;
			}
			remove
			{
				StatusServices.AddedStatus -= value;
			}
		}

		/// <summary>
		/// Occurs when removed alarm group status.
		/// </summary>
		public event EventHandler<EventArgsCurrentCompositeStateStatus<CurrentAlarmGroupStatus>> RemovedAlarmGroupStatus
		{
			add
			{
				StatusServices.RemovedAlarmGroupStatus += value;
			}
			remove
			{
				StatusServices.RemovedAlarmGroupStatus -= value;
			}
		}

		/// <summary>
		/// Occurs when removed real time instrument status.
		/// </summary>
		public event EventHandler<EventArgsCurrentCompositeStateStatus<CurrentRealTimeInstrumentStatus>> RemovedRealTimeInstrumentStatus
		{
			add
			{
				StatusServices.RemovedRealTimeInstrumentStatus += value;
			}
			remove
			{
				StatusServices.RemovedRealTimeInstrumentStatus -= value;
			}
		}

		/// <summary>
		/// Occurs when removed status.
		/// </summary>
		public event EventHandler<EventArgsCurrentCompositeStateStatus<CurrentCompositeStateStatus>> RemovedStatus
		{
			add
			{
				StatusServices.RemovedStatus += value;
			}
			remove
			{
				StatusServices.RemovedStatus -= value;
			}
		}

		/// <summary>
		/// Occurs when updated alarm group owned data sets.
		/// </summary>
		public event EventHandler<EventArgsCurrentCompositeStateStatus<CurrentAlarmGroupStatus>> UpdatedAlarmGroupOwnedDataSets
		{
			add
			{
				StatusServices.UpdatedAlarmGroupOwnedDataSets += value;
			}
			remove
			{
				StatusServices.UpdatedAlarmGroupOwnedDataSets -= value;
			}
		}

		/// <summary>
		/// Occurs when updated alarm group status.
		/// </summary>
		public event EventHandler<EventArgsCurrentCompositeStateStatus<CurrentAlarmGroupStatus>> UpdatedAlarmGroupStatus
		{
			add
			{
				StatusServices.UpdatedAlarmGroupStatus += value;
			}
			remove
			{
				StatusServices.UpdatedAlarmGroupStatus -= value;
			}
		}

		/// <summary>
		/// Occurs when updated real time instrument identifier.
		/// </summary>
		public event EventHandler<EventArgsCurrentCompositeStateStatus<CurrentRealTimeInstrumentStatus>> UpdatedRealTimeInstrumentID
		{
			add
			{
				StatusServices.UpdatedRealTimeInstrumentID += value;
			}
			remove
			{
				StatusServices.UpdatedRealTimeInstrumentID -= value;
			}
		}

		/// <summary>
		/// Occurs when updated real time instrument status.
		/// </summary>
		public event EventHandler<EventArgsCurrentCompositeStateStatus<CurrentRealTimeInstrumentStatus>> UpdatedRealTimeInstrumentStatus
		{
			add
			{
				StatusServices.UpdatedRealTimeInstrumentStatus += value;
			}
			remove
			{
				StatusServices.UpdatedRealTimeInstrumentStatus -= value;
			}
		}

		/// <summary>
		/// Occurs when updated status.
		/// </summary>
		public event EventHandler<EventArgsCurrentCompositeStateStatus<CurrentCompositeStateStatus>> UpdatedStatus
		{
			add
			{
				StatusServices.UpdatedStatus += value;
			}
			remove
			{
				StatusServices.UpdatedStatus -= value;
			}
		}

		/// <summary>
		/// Occurs when updated system status.
		/// </summary>
		public event EventHandler<EventArgsCurrentCompositeStateStatus<CurrentSystemStatus>> UpdatedSystemStatus
		{
			add
			{
				StatusServices.UpdatedSystemStatus += value;
			}
			remove
			{
				StatusServices.UpdatedSystemStatus -= value;
			}
		}
	}
}
