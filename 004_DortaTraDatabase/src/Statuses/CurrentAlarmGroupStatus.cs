/*
 * Keeps a live, combined status for one alarm group by folding together the statuses of the data
 * sets it owns. The constructor registers DataCollectionError, Alarm, Warning and Normal child
 * states, then calls Update once. Update can swap in or clear the owned collection. It then
 * rereads the group's alarm trigger and combines each owned data set's collection state, error
 * messages and alarm status. Finally it writes the child states and fields between BeginUpdate and
 * EndUpdate. An owned data set's Updated event only raises NeedToUpdateStatus, so some other
 * caller must watch that flag and call Update.
 */
using System;

using Bribelio.Core.Collections;

using DortaTra.DataStructures.Alarming;
using DortaTra.DataStructures.DataSets;
using DortaTra.DataStructures.Statuses;
using DortaTra.Database.Alarming;
using DortaTra.Database.DataSets;


namespace DortaTra.Database.Statuses
{
	public class CurrentAlarmGroupStatus : CurrentCompositeStateStatus
	{
		//events
		private EventHandler<EventArgs> UpdatedOwnedDataSetsEvent;

		#region private fields
		/// <summary>
		/// Highest-ranked alarm status seen among owned data sets at the last Update, rebuilt in
		/// fault if any of them was in fault; Unknown when the group is disabled or nothing has
		/// reported.
		/// </summary>
		private AlarmStatus						m_statusAlarm;
		/// <summary>
		/// True only when a trigger exists for this group ID, its type is GroupStatus and it is
		/// enabled.
		/// </summary>
		private bool							m_bIsAlarmGroupEnabled;
		private DataCollectionState				m_iDataCollectionState;
		/// <summary>
		/// Data-collection failure messages first, then bad data-point status messages; any entry
		/// turns the status colours to DataCollectionError.
		/// </summary>
		private StringSet						m_colErrorMessages;
		private CurrentDataCollection			m_colDataSets;
		/// <summary>
		/// Raised by CurrentData_Updated and cleared at the end of every Update.
		/// </summary>
		private bool							m_bNeedToUpdateStatus;
		private bool							m_bNeedToUpdateOwnedDataSets;
		#endregion private fields

		#region public constructors

		//events
		public event EventHandler<EventArgs> UpdatedOwnedDataSets
		{
			add { UpdatedOwnedDataSetsEvent += value; }
			remove { UpdatedOwnedDataSetsEvent -= value; }
		}

		public CurrentAlarmGroupStatus(ConfigStatusAlarmGroup cfgStatus) : base(cfgStatus)
		{
			ConfigStatusAlarmGroupState	cfgStateStatus = null;

			m_statusAlarm = AlarmStatuses.Unknown;
			m_bIsAlarmGroupEnabled = false;
			m_iDataCollectionState = DataCollectionState.Stopped;
			m_colErrorMessages = new StringSet();

			m_colDataSets = new CurrentDataCollection();

			m_bNeedToUpdateOwnedDataSets = false;
			m_bNeedToUpdateStatus = false;

			// Config was set by the base constructor, so the group ID is already readable here.
			int		iAlarmGroupID = AlarmGroupID;

			cfgStateStatus = new ConfigStatusAlarmGroupState(iAlarmGroupID, StateTypes.DataCollectionError);
			m_allStateStatuses.Add(new CurrentStateStatus(cfgStateStatus));

			cfgStateStatus = new ConfigStatusAlarmGroupState(iAlarmGroupID, StateTypes.Alarm);
			m_allStateStatuses.Add(new CurrentStateStatus(cfgStateStatus));

			cfgStateStatus = new ConfigStatusAlarmGroupState(iAlarmGroupID, StateTypes.Warning);
			m_allStateStatuses.Add(new CurrentStateStatus(cfgStateStatus));

			cfgStateStatus = new ConfigStatusAlarmGroupState(iAlarmGroupID, StateTypes.Normal);
			m_allStateStatuses.Add(new CurrentStateStatus(cfgStateStatus));

			// The owned collection is still empty and is passed as itself, so this first pass
			// leaves Unknown and Stopped in place and raises no UpdatedOwnedDataSets.
			Update();
		}
		#endregion public constructors


		#region public properties
		public int AlarmGroupID
		{
			get { return ((ConfigStatusAlarmGroup)(Config)).AlarmGroupId; }
		}

		public AlarmStatus AlarmStatus
		{
			get { return m_statusAlarm; }
		}

		/// <summary>
		/// Checks run in a fixed precedence: disabled, then no owned data sets, then collection
		/// stopped, then no alarm status yet. Only after all of them does the alarm status name
		/// show.
		/// </summary>
		public override string StatusMessage
		{
			get
			{
				string	sMessage = null;

				if (m_bIsAlarmGroupEnabled == false)
				{
					sMessage = Core.Strings.AlarmGroupDisabled;
				}
				else if (m_colDataSets.Count <= 0)
				{
					sMessage = Core.Strings.AlarmGroupIsEmpty;
				}
				else if (m_iDataCollectionState == DataCollectionState.Stopped)
				{
					sMessage = Core.Strings.AlarmGroupDataCollectionStopped;
				}
				else if (m_statusAlarm.Equals(AlarmStatuses.Unknown))
				{
					sMessage = Core.Strings.DataCollectionStateWaitingForData;
				}
				else
				{
					sMessage = m_statusAlarm.Name;
				}

				return sMessage;
			}
		}

		public override StatusColors StatusColors
		{
			get
			{
				StatusColors	statusColors = StatusColors.Empty;

				// A stopped collection does not change the colours the way it changes the message;
				// only disabled or empty groups fall back to Shutdown colours.
				if ((m_bIsAlarmGroupEnabled == false) || (m_colDataSets.Count <= 0))
				{
					statusColors = StateTypes.Shutdown.StatusColors;
				}
				else if (m_colErrorMessages.Count > 0)
				{
					statusColors = StateTypes.DataCollectionError.StatusColors;
				}
				else
				{
					statusColors = m_statusAlarm.Colors;
				}

				return statusColors;
			}
		}

		public DataCollectionState DataCollectionState
		{
			get { return m_iDataCollectionState; }
		}

		public ReadOnlyStringSet ErrorMessages
		{
			get { return new ReadOnlyStringSet(m_colErrorMessages); }
		}

		public ReadOnlyCurrentDataCollection OwnedDataSets
		{
			get { return new ReadOnlyCurrentDataCollection(m_colDataSets); }
		}

		public bool NeedToUpdateStatus
		{
			get { return m_bNeedToUpdateStatus; }
			set { m_bNeedToUpdateStatus = value; }
		}

		public bool NeedToUpdateOwnedDataSets
		{
			get { return m_bNeedToUpdateOwnedDataSets; }
			set { m_bNeedToUpdateOwnedDataSets = value; }
		}
		#endregion public properties


		#region public methods
		public void Update()
		{
			// Passing the owned collection itself keeps it unchanged, so only the status is
			// recomputed and no UpdatedOwnedDataSets is raised.
			Update(m_colDataSets);
		}

		public void Update(CurrentDataCollection colDataSets)
		{
			StringSet					colErrorMessages = new StringSet();
			StringSet					colBadStatusMessages = new StringSet();
			ConfigAlarmTrigger			trigAlarmTrigger = null;
			CurrentData					currDataSet;
			CurrentStatusDataSet		statusCurrentDataSet;
			AlarmStatus					statusAlarm = AlarmStatuses.Unknown;
			AlarmStatus					statusAlarmDataSet;
			DataCollectionState			iDataCollectionState = DataCollectionState.Stopped;
			DateTime					dtLastUpdate = DateTime.MinValue;
			int							iCompareTo = 0;
			bool						bDataSetsExistBeforeUpdate = false;
			bool						bIsAlarmGroupEnabled = false;
			bool						bFound = false;

			// first see if our current set of datasets has changed and remove the event handlers on the current data sets.
			// we will add event handlers back once we know which of the current data sets are owned by us
			if (colDataSets == null)
			{
				// A null argument empties the owned collection in place, so the loop below has
				// nothing to visit and no handlers are added back.
				colDataSets = m_colDataSets;

				if (m_colDataSets.Count > 0)
				{
					RemoveEventHandlersFrom(m_colDataSets);

					m_colDataSets.Clear();

					// The event is raised only if something was actually cleared; clearing an
					// already empty collection stays silent.
					bDataSetsExistBeforeUpdate = true;
				}
			}
			else if (colDataSets != m_colDataSets)
			{
				RemoveEventHandlersFrom(m_colDataSets);
				m_colDataSets = colDataSets;
				AddEventHandlersTo(m_colDataSets);

				// Replacing with a different collection always raises UpdatedOwnedDataSets, even
				// when both collections are empty.
				bDataSetsExistBeforeUpdate = true;
			}

			bIsAlarmGroupEnabled = false;
			// The trigger is looked up by the alarm group ID; any other trigger type leaves the
			// group disabled.
			trigAlarmTrigger = AlarmServices.AlarmTriggers[AlarmGroupID];

			if (trigAlarmTrigger != null)
			{
				if (trigAlarmTrigger.TriggerType.Equals(AlarmTriggerTypes.GroupStatus))
				{
					bIsAlarmGroupEnabled = trigAlarmTrigger.Enabled;
				}
			}

			if (bIsAlarmGroupEnabled)
			{
				foreach (CurrentData loopCurrDataSet in m_colDataSets)
				{
					currDataSet = loopCurrDataSet;

					// A data set with no entry in AlarmServices.DataSetStatuses is skipped
					// entirely: its state, errors and alarm status are ignored.
					if ((statusCurrentDataSet = AlarmServices.DataSetStatuses[currDataSet.Config.DataSetID]) != null)
					{
						// process data collection errors
						if (iDataCollectionState == DataCollectionState.Stopped)
						{
							iDataCollectionState = currDataSet.DataCollectionState;
						}
						else if ((iDataCollectionState == DataCollectionState.Sampling) && (currDataSet.DataCollectionState == DataCollectionState.Starting))
						{
							// set to starting if any datasets are still starting
							iDataCollectionState = currDataSet.DataCollectionState;
						}

						// A failed data set contributes only its failure message; bad data-point
						// messages are gathered only from data sets whose collection has not
						// failed.
						if (currDataSet.HasDataCollectionFailed() == true)
						{
							colErrorMessages.Add(currDataSet.DataCollectionErrorMessage);
						}
						else if (currDataSet.HasDataPoint())
						{
							if (currDataSet.DataPoint.Status.IsBad())
							{
								colBadStatusMessages.AddRange(currDataSet.DataPoint.Status.BadStatusMessages);
							}
						}

						// process alarm status of datasets
						statusAlarmDataSet = new AlarmStatus(statusCurrentDataSet.AlarmStatus.ID, false);
						iCompareTo = statusAlarmDataSet.CompareTo(statusAlarm, true);

						// if this is equal, so we can know which status has the latest status message
						if (iCompareTo >= 0)
						{
							// only set if it is greater than the current so we don't just always get the last one in the list
							if (iCompareTo > 0)
							{
								statusAlarm = statusAlarmDataSet;
							}

							// only set if it is more recent
							if (statusCurrentDataSet.LastUpdated.CompareTo(dtLastUpdate) > 0)
							{
								dtLastUpdate = statusCurrentDataSet.LastUpdated;
							}
						}

						// if any dataset is in fault, then the group is in fault
						if (statusCurrentDataSet.AlarmStatus.InFault())
						{
							// Only the first faulting data set can move the time here; later
							// faulting ones pass through only the ranking check above.
							if (bFound == false)
							{
								bFound = true;

								if (statusCurrentDataSet.LastUpdated.CompareTo(dtLastUpdate) > 0)
								{
									dtLastUpdate = statusCurrentDataSet.LastUpdated;
								}
							}
						}
					}
				}

				if (bFound)
				{
					statusAlarm = new AlarmStatus(statusAlarm.ID, true);
				}

				colErrorMessages.AddRange(colBadStatusMessages);
			}
			else
			{
				// A disabled group ignores all data sets, stamps the current time and leaves the
				// alarm status Unknown with no error messages.
				iDataCollectionState = DataCollectionState.Stopped;
				dtLastUpdate = DateTime.Now;
			}

			BeginUpdate();

			// update error states
			AllStates[StateTypes.DataCollectionError].Update(
				(statusAlarm.InFault()) ||
				(colErrorMessages.Count > 0),
				dtLastUpdate);

			// update alarm states
			AllStates[StateTypes.Alarm].Update(
				statusAlarm.Equals(AlarmStatuses.Alarm, true),
				dtLastUpdate);

			AllStates[StateTypes.Warning].Update(
				statusAlarm.Equals(AlarmStatuses.Warning, true),
				dtLastUpdate);

			AllStates[StateTypes.Normal].Update(
				statusAlarm.Equals(AlarmStatuses.Normal, true),
				dtLastUpdate);

			// update concrete-specific states
			if (m_bIsAlarmGroupEnabled != bIsAlarmGroupEnabled)
			{
				m_bIsAlarmGroupEnabled = bIsAlarmGroupEnabled;

				OnUpdatedStatus();
			}

			if (m_iDataCollectionState != iDataCollectionState)
			{
				m_iDataCollectionState = iDataCollectionState;

				OnUpdatedStatus();
			}

			// set error
			if (m_colErrorMessages.NotEquals(colErrorMessages))
			{
				// The set is replaced by the freshly built one rather than edited.
				m_colErrorMessages = colErrorMessages;

				OnUpdatedStatus();
			}

			// set statuses
			m_statusAlarm = statusAlarm;
			m_dtLastUpdate = dtLastUpdate;

			m_bNeedToUpdateOwnedDataSets = false;
			m_bNeedToUpdateStatus = false;

			EndUpdate();

			// Raised after EndUpdate, so listeners see the finished status of the new or cleared
			// owned collection.
			if (bDataSetsExistBeforeUpdate == true)
			{
				if (UpdatedOwnedDataSetsEvent != null)
				{
					UpdatedOwnedDataSetsEvent(this, EventArgs.Empty);
				}
			}
		}

		/// <summary>
		/// Hooks Updated on each data set in the collection; a null collection is ignored.
		/// </summary>
		private void AddEventHandlersTo(CurrentDataCollection colDataSets)
		{
			if (colDataSets == null)
			{
				return;
			}

			foreach (CurrentData currDataSet in colDataSets)
			{
				currDataSet.Updated += new EventHandler<EventArgs>(CurrentData_Updated);
			}

		}

		private void RemoveEventHandlersFrom(CurrentDataCollection colDataSets)
		{
			if (colDataSets == null)
			{
				return;
			}

			foreach (CurrentData currDataSet in colDataSets)
			{
				currDataSet.Updated -= new EventHandler<EventArgs>(CurrentData_Updated);
			}
		}

		/// <summary>
		/// Does not recompute anything; it only flags that Update is needed.
		/// </summary>
		private void CurrentData_Updated(object sender, EventArgs e)
		{
			m_bNeedToUpdateStatus = true;
		}
		#endregion public methods
	}
}
