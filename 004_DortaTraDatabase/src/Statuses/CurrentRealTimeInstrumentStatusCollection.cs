/*
 * Holds instrument contact statuses and finds or removes them by contact ID, or finds them by the
 * instrument each one last resolved. Each member's UpdatedCurrentInstrument is passed on as a
 * collection event naming that member. The AddedItem handler subscribes the pass-on handler to the
 * added status, while RemovedItem and Clearing unsubscribe it from one or every member.
 */
using System;

using DortaTra.DataStructures.Statuses;


namespace DortaTra.Database.Statuses
{
	public class CurrentRealTimeInstrumentStatusCollection : CurrentCompositeStateStatusCollection<CurrentRealTimeInstrumentStatus>
	{
		//events
		private EventHandler<EventArgsCurrentCompositeStateStatus<CurrentRealTimeInstrumentStatus>>	UpdatedCurrentInstrumentEvent;


		#region public constructors
		public event EventHandler<EventArgsCurrentCompositeStateStatus<CurrentRealTimeInstrumentStatus>> UpdatedCurrentInstrument
		{
			add { UpdatedCurrentInstrumentEvent += value; }
			remove { UpdatedCurrentInstrumentEvent -= value; }
		}
		#endregion public constructors


		#region public methods
		/// <summary>
		/// Linear search that removes only the first status with the given contact ID and returns
		/// Remove's result. It returns straight after Remove, so enumeration never goes on over the
		/// changed collection. Returns false when none matches.
		/// </summary>
		public bool RemoveByInstrumentContactID(int iInstrumentContactID)
		{
			CurrentRealTimeInstrumentStatus	currStatus = null;

			foreach (CurrentRealTimeInstrumentStatus loopCurrStatus in this)
			{
				currStatus = loopCurrStatus;

				if (currStatus.InstrumentContactID == iInstrumentContactID)
				{
					return Remove(currStatus);
				}
			}

			return false;
		}

		/// <summary>
		/// Returns the first status with the given contact ID, or null when none matches.
		/// </summary>
		public CurrentRealTimeInstrumentStatus GetByInstrumentContactID(int iInstrumentContactID)
		{
			CurrentRealTimeInstrumentStatus	currStatus = null;

			foreach (CurrentRealTimeInstrumentStatus loopCurrStatus in this)
			{
				currStatus = loopCurrStatus;

				if (currStatus.InstrumentContactID == iInstrumentContactID)
				{
					return currStatus;
				}
			}

			return null;
		}

		/// <summary>
		/// Matches on the instrument resolved at each status's last contact update, so the result
		/// can change after an update. Statuses with no resolved instrument yet are skipped, and
		/// null comes back when none matches.
		/// </summary>
		public CurrentRealTimeInstrumentStatus GetByInstrumentID(int iInstrumentID)
		{
			CurrentRealTimeInstrumentStatus	currStatus = null;

			foreach (CurrentRealTimeInstrumentStatus loopCurrStatus in this)
			{
				currStatus = loopCurrStatus;

				if ((currStatus.CurrentInstrument != null) && (currStatus.CurrentInstrument.InstrumentID == iInstrumentID))
				{
					return currStatus;
				}
			}

			return null;
		}
		#endregion public methods


		#region private methods
		private void CurrentRealTimeInstrumentStatusCollection_AddedItem(object sender, EventArgsCurrentCompositeStateStatus<CurrentRealTimeInstrumentStatus> e)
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

			e.Status.UpdatedCurrentInstrument += new EventHandler<EventArgs>(CurrentRealTimeInstrumentStatus_UpdatedCurrentInstrument);
		}

		private void CurrentRealTimeInstrumentStatusCollection_RemovedItem(object sender, EventArgsCurrentCompositeStateStatus<CurrentRealTimeInstrumentStatus> e)
		{
			if (e == null)
			{
				return;
			}

			if (e.Status == null)
			{
				return;
			}

			e.Status.UpdatedCurrentInstrument -= new EventHandler<EventArgs>(CurrentRealTimeInstrumentStatus_UpdatedCurrentInstrument);
		}

		private void CurrentRealTimeInstrumentStatusCollection_Clearing(object sender, EventArgs e)
		{
			foreach (CurrentRealTimeInstrumentStatus currStatus in this)
			{
				currStatus.UpdatedCurrentInstrument -= new EventHandler<EventArgs>(CurrentRealTimeInstrumentStatus_UpdatedCurrentInstrument);
			}
		}

		private void CurrentRealTimeInstrumentStatus_UpdatedCurrentInstrument(object sender, EventArgs e)
		{
			if (sender == null)
			{
				return;
			}

			if (UpdatedCurrentInstrumentEvent != null)
			{
				// The sender is cast to CurrentRealTimeInstrumentStatus, so a sender of another
				// type throws InvalidCastException here.
				UpdatedCurrentInstrumentEvent(this, new EventArgsCurrentCompositeStateStatus<CurrentRealTimeInstrumentStatus>((CurrentRealTimeInstrumentStatus)sender));
			}
		}
		#endregion private methods
	}
}
