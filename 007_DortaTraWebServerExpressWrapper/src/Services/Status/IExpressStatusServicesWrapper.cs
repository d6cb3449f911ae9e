using System;
using DortaTra.Database;
using DortaTra.Database.Statuses;
using DortaTra.DataStructures.Statuses;

namespace DortaTra.WebServer.ExpressWrapper.Services.Status
{
	/// <summary>
	/// Exposes the current statuses and raises add, remove and update events for each collection.
	/// </summary>
	public interface IExpressStatusServicesWrapper
	{
		//
		// Summary:
		//     The read-only collection of all State & Composite Statuses that are tracked
		//     by the server.
		ReadOnlyCurrentStateStatusCollection AllStateStatuses { get; }

		
		//
		// Summary:
		//     Raised after the SystemStatus instance is replaced by a new status instance.
		event EventHandler<EventArgsCurrentCompositeStateStatus<CurrentSystemStatus>> UpdatedSystemStatus;
		//
		// Summary:
		//     Current System Status
		CurrentSystemStatus SystemStatus { get; }
		//
		// Summary:
		//     Alarm Gruoup Status Collection
		CurrentAlarmGroupStatusCollection AlarmGroupStatuses { get; }

		//
		// Summary:
		//     Real-Time Instrument Status Collection
		CurrentRealTimeInstrumentStatusCollection RealTimeInstrumentStatuses { get; }
		
		#region (Base) - Current Status Events

		//
		// Summary:
		//     Raised after a new Alarm Group Status instance has been added to the collection.
		event EventHandler<EventArgsCurrentCompositeStateStatus<CurrentAlarmGroupStatus>> AddedAlarmGroupStatus;
		//
		// Summary:
		//     Raised after an Alarm Group Status instance has been removed from the collection.
		event EventHandler<EventArgsCurrentCompositeStateStatus<CurrentAlarmGroupStatus>> RemovedAlarmGroupStatus;
		//
		// Summary:
		//     Raised after an Alarm Group Status instance has been modified in the collection.
		event EventHandler<EventArgsCurrentCompositeStateStatus<CurrentAlarmGroupStatus>> UpdatedAlarmGroupStatus;
		//
		// Summary:
		//     Raised after the owned data sets collection of the Alarm Group Status instance
		//     is Modified.
		event EventHandler<EventArgsCurrentCompositeStateStatus<CurrentAlarmGroupStatus>>
			UpdatedAlarmGroupOwnedDataSets;

		//
		// Summary:
		//     Raised after a new Real-Time Instrument Status instance has been added to the
		//     collection.
		event EventHandler<EventArgsCurrentCompositeStateStatus<CurrentRealTimeInstrumentStatus>>
			AddedRealTimeInstrumentStatus;
		//
		// Summary:
		//     Raised after an Real-Time Instrument Status instance has been removed from the
		//     collection.
		event EventHandler<EventArgsCurrentCompositeStateStatus<CurrentRealTimeInstrumentStatus>>
			RemovedRealTimeInstrumentStatus;
		//
		// Summary:
		//     Raised after an Real-Time Instrument Status instance has been modified in the
		//     collection.
		event EventHandler<EventArgsCurrentCompositeStateStatus<CurrentRealTimeInstrumentStatus>>
			UpdatedRealTimeInstrumentStatus;
		//
		// Summary:
		//     Raised after the InstrumentID property for a Real-Time Instrument Status instance
		//     has been modified.
		event EventHandler<EventArgsCurrentCompositeStateStatus<CurrentRealTimeInstrumentStatus>>
			UpdatedRealTimeInstrumentID;

		//
		// Summary:
		//     Raised after a new status instance has been added to the collection.
		event EventHandler<EventArgsCurrentCompositeStateStatus<CurrentCompositeStateStatus>>
			AddedStatus;
		//
		// Summary:
		//     Raised after a status has been removed from the collection.
		event EventHandler<EventArgsCurrentCompositeStateStatus<CurrentCompositeStateStatus>> RemovedStatus;
		//
		// Summary:
		//     Raised after a status is modified in the collection.
		event EventHandler<EventArgsCurrentCompositeStateStatus<CurrentCompositeStateStatus>>
			UpdatedStatus;

		#endregion (Base) - Current Status Events
	}
}
