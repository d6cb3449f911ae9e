/*
 * Holds alarm group statuses, finds or removes one by alarm group ID, and passes on each member's
 * UpdatedOwnedDataSets as a collection event naming that member. The AddedItem handler subscribes
 * the pass-on handler to the added status, while RemovedItem and Clearing unsubscribe it from one
 * or every member.
 */
using System;

using DortaTra.DataStructures.Statuses;


namespace DortaTra.Database.Statuses
{
	public class CurrentAlarmGroupStatusCollection : CurrentCompositeStateStatusCollection<CurrentAlarmGroupStatus>
	{
		//events
		private EventHandler<EventArgsCurrentCompositeStateStatus<CurrentAlarmGroupStatus>>			UpdatedOwnedDataSetsEvent;


		#region public constructors
		public event EventHandler<EventArgsCurrentCompositeStateStatus<CurrentAlarmGroupStatus>> UpdatedOwnedDataSets
		{
			add { UpdatedOwnedDataSetsEvent += value; }
			remove { UpdatedOwnedDataSetsEvent -= value; }
		}
		#endregion public constructors


		#region public methods
		/// <summary>
		/// Linear search that removes only the first status with the given group ID and returns
		/// Remove's result. It returns straight after Remove, so enumeration never continues over
		/// the changed collection. Returns false when no status matches.
		/// </summary>
		public bool RemoveByAlarmGroupID(int iAlarmGroupID)
		{
			CurrentAlarmGroupStatus	currStatus = null;

			foreach (CurrentAlarmGroupStatus loopCurrStatus in this)
			{
				currStatus = loopCurrStatus;

				if (currStatus.AlarmGroupID == iAlarmGroupID)
				{
					return Remove(currStatus);
				}
			}

			return false;
		}

		/// <summary>
		/// Returns the first status with the given group ID, or null when none matches.
		/// </summary>
		public CurrentAlarmGroupStatus GetByAlarmGroupId(int iAlarmGroupID)
		{
			CurrentAlarmGroupStatus	currStatus = null;

			foreach (CurrentAlarmGroupStatus loopCurrStatus in this)
			{
				currStatus = loopCurrStatus;

				if (currStatus.AlarmGroupID == iAlarmGroupID)
				{
					return currStatus;
				}
			}

			return null;
		}
		#endregion public methods


		#region private methods
		private void CurrentAlarmGroupStatusCollection_AddedItem(object sender, EventArgsCurrentCompositeStateStatus<CurrentAlarmGroupStatus> e)
		{
			// Null arguments or a null status are ignored, so nothing is subscribed.
			if (e == null)
			{
				return;
			}

			if (e.Status == null)
			{
				return;
			}

			e.Status.UpdatedOwnedDataSets += new EventHandler<EventArgs>(CurrentAlarmGroupStatus_UpdatedOwnedDataSets);
		}

		private void CurrentAlarmGroupStatusCollection_RemovedItem(object sender, EventArgsCurrentCompositeStateStatus<CurrentAlarmGroupStatus> e)
		{
			if (e == null)
			{
				return;
			}

			if (e.Status == null)
			{
				return;
			}

			e.Status.UpdatedOwnedDataSets -= new EventHandler<EventArgs>(CurrentAlarmGroupStatus_UpdatedOwnedDataSets);
		}

		private void CurrentAlarmGroupStatusCollection_Clearing(object sender, EventArgs e)
		{
			foreach (CurrentAlarmGroupStatus currStatus in this)
			{
				currStatus.UpdatedOwnedDataSets -= new EventHandler<EventArgs>(CurrentAlarmGroupStatus_UpdatedOwnedDataSets);
			}
		}

		private void CurrentAlarmGroupStatus_UpdatedOwnedDataSets(object sender, EventArgs e)
		{
			if (sender == null)
			{
				return;
			}

			if (UpdatedOwnedDataSetsEvent != null)
			{
				// The sender is cast to CurrentAlarmGroupStatus, so a sender of another type
				// throws InvalidCastException here.
				UpdatedOwnedDataSetsEvent(this, new EventArgsCurrentCompositeStateStatus<CurrentAlarmGroupStatus>((CurrentAlarmGroupStatus)sender));
			}
		}
		#endregion private methods
	}
}
