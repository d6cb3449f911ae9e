/*
 * Keeps the live, combined status of one instrument contact across six child states: Alarm,
 * Warning, Normal, DataCollectionError, Started and Stopped. Each Update overload feeds a
 * different part of it. An InstrumentContactStatus sets the resolved instrument, driver message,
 * error messages and error state. A DriverState sets Started or Stopped. An AlarmStatus sets the
 * alarm states and can turn on the error state. StatusMessage and StatusColors read those child
 * states in fixed precedence, and UpdatedCurrentInstrument is raised after EndUpdate when the
 * resolved instrument changes.
 */
using System;

using Bribelio.Core.Collections;

using DortaTra.DataStructures.Alarming;
using DortaTra.DataStructures.Instrumentation.Devices;
using DortaTra.DataStructures.Instrumentation.Drivers;
using DortaTra.DataStructures.Statuses;
using DortaTra.Database.Instrumentation.Devices;


namespace DortaTra.Database.Statuses
{
	public class CurrentRealTimeInstrumentStatus : CurrentCompositeStateStatus
	{
		//events
		private EventHandler<EventArgs> UpdatedCurrentInstrumentEvent;

		#region private fields
		/// <summary>
		/// Resolved from InstrumentServices by the InstrumentID of the last contact status; null
		/// until the first such Update.
		/// </summary>
		private ConfigInstrument				m_cfgCurrentInstrument;
		private AlarmStatus						m_statusAlarm;
		// as which to show in the status... driver message takes precedence over all other states
		private string							m_sDriverMessage;
		private StringSet						m_colErrorMessages;
		#endregion private fields

		#region public constructors
		//events
		public event EventHandler<EventArgs> UpdatedCurrentInstrument
		{
			add { UpdatedCurrentInstrumentEvent += value; }
			remove { UpdatedCurrentInstrumentEvent -= value;}
		}

		public CurrentRealTimeInstrumentStatus(ConfigStatusRealTimeInstrument cfgStatus) : base(cfgStatus)
		{
			ConfigStatusRealTimeInstrumentState	cfgStateStatus = null;

			m_cfgCurrentInstrument = null;
			m_statusAlarm = AlarmStatuses.Unknown;
			m_sDriverMessage = string.Empty;
			m_colErrorMessages = new StringSet();

			// Read from the constructor argument, which is the same config the base constructor
			// stored as Config.
			int		iInstrumentContactID = cfgStatus.InstrumentContactID;

			cfgStateStatus = new ConfigStatusRealTimeInstrumentState(iInstrumentContactID, StateTypes.Alarm);
			m_allStateStatuses.Add(new CurrentStateStatus(cfgStateStatus));

			cfgStateStatus = new ConfigStatusRealTimeInstrumentState(iInstrumentContactID, StateTypes.Warning);
			m_allStateStatuses.Add(new CurrentStateStatus(cfgStateStatus));

			cfgStateStatus = new ConfigStatusRealTimeInstrumentState(iInstrumentContactID, StateTypes.Normal);
			m_allStateStatuses.Add(new CurrentStateStatus(cfgStateStatus));

			cfgStateStatus = new ConfigStatusRealTimeInstrumentState(iInstrumentContactID, StateTypes.DataCollectionError);
			m_allStateStatuses.Add(new CurrentStateStatus(cfgStateStatus));

			cfgStateStatus = new ConfigStatusRealTimeInstrumentState(iInstrumentContactID, StateTypes.Started);
			m_allStateStatuses.Add(new CurrentStateStatus(cfgStateStatus));

			cfgStateStatus = new ConfigStatusRealTimeInstrumentState(iInstrumentContactID, StateTypes.Stopped);
			m_allStateStatuses.Add(new CurrentStateStatus(cfgStateStatus));

			// Starts with Stopped active and Started inactive, stamped with the current time.
			Update(DriverState.Stopped);
		}
		#endregion public constructors


		#region public properties
		public int InstrumentContactID
		{
			get { return ((ConfigStatusRealTimeInstrument)Config).InstrumentContactID; }
		}

		public override string StatusMessage
		{
			get
			{
				CurrentStateStatus	currStatus = null;

				// DriverMessage already returns the Stopped state's name while Stopped is active,
				// so a stopped driver is reported here.
				if (DriverMessage.Length > 0)
				{
					return DriverMessage;
				}

				currStatus = AllStates[StateTypes.DataCollectionError];

				if (currStatus.IsActive())
				{
					return currStatus.StatusMessage;
				}

				currStatus = AllStates[StateTypes.Started];

				if (currStatus.IsActive())
				{
					return currStatus.StatusMessage;
				}

				currStatus = AllStates[StateTypes.Stopped];
				
				if (currStatus.IsActive())
				{
					return currStatus.StatusMessage;
				}

				return Core.Strings.DriverStatusStopped;
			}
		}

		public override StatusColors StatusColors
		{
			get
			{
				// Stopped colours win, then DataCollectionError. A started driver whose alarm
				// status ranks below Normal gets empty colours; everything else uses the alarm
				// status colours.
				if (AllStates[StateTypes.Stopped].IsActive())
				{
					return StateTypes.Stopped.StatusColors;
				}
				else if (AllStates[StateTypes.DataCollectionError].IsActive())
				{
					return StateTypes.DataCollectionError.StatusColors;
				}
				else if ((AllStates[StateTypes.Started].IsActive()) && (m_statusAlarm.CompareTo(AlarmStatuses.Normal, true) < 0))
				{
					return StatusColors.Empty;
				}
				else
				{
					return m_statusAlarm.Colors;
				}
			}
		}

		public ConfigInstrument CurrentInstrument
		{
			get { return m_cfgCurrentInstrument; }
		}

		public AlarmStatus AlarmStatus
		{
			get { return m_statusAlarm; }
		}

		public string DriverMessage
		{
			get
			{
				// While Stopped is active, the stored driver message is hidden behind the Stopped
				// state's name.
				if (AllStates[StateTypes.Stopped].IsActive())
				{
					return StateTypes.Stopped.Name;
				}
				else
				{
					return m_sDriverMessage;
				}

			}
		}

		public ReadOnlyStringSet ErrorMessages
		{
			get { return new ReadOnlyStringSet(m_colErrorMessages); }
		}
		#endregion public properties


		#region public methods
		public void Update(InstrumentContactStatus status)
		{
			ConfigInstrument	cfgInstrument = null;
			bool				bIsCurrentInstrumentUpdated = false;

			BeginUpdate();

			// The status is dereferenced without a check, so it must not be null.
			cfgInstrument = InstrumentServices.Items[status.InstrumentID];

			if (ConfigInstrument.Equals(m_cfgCurrentInstrument, cfgInstrument) == false)
			{
				m_cfgCurrentInstrument = cfgInstrument;

				bIsCurrentInstrumentUpdated = true;
			}

			m_sDriverMessage = status.DriverMessage;
			m_colErrorMessages = status.ErrorMessages;
			m_colErrorMessages = (StringSet)(status.ErrorMessages.Clone());

			// This overload is the only one that can turn DataCollectionError off; Update with an
			// AlarmStatus can only turn it on.
			AllStates[StateTypes.DataCollectionError].Update(
				status.DataCollectionErrorOccurred ||
				status.MeasurementErrorOccurred);

			// Unlike the alarm group, OnUpdatedStatus is called on every contact update, changed
			// or not.
			OnUpdatedStatus();

			EndUpdate();

			if (bIsCurrentInstrumentUpdated == true)
			{
				if (UpdatedCurrentInstrumentEvent != null)
				{
					UpdatedCurrentInstrumentEvent(this, EventArgs.Empty);
				}
			}
		}

		public void Update(DriverState stateDriver)
		{
			BeginUpdate();

			m_dtLastUpdate = DateTime.Now;

			// Any driver state other than Stopped counts as Started, so exactly one of the two
			// states is active after each call.
			AllStates[StateTypes.Started].Update(stateDriver != DriverState.Stopped, m_dtLastUpdate);
			AllStates[StateTypes.Stopped].Update(stateDriver == DriverState.Stopped, m_dtLastUpdate);

			EndUpdate();
		}

		public void Update(AlarmStatus statusAlarm)
		{
			// Stamps the update with the current time.
			Update(statusAlarm, DateTime.Now);
		}

		public void Update(AlarmStatus statusAlarm, DateTime dtUpdateTime)
		{
			BeginUpdate();

			// update alarm states
			AllStates[StateTypes.Alarm].Update(
				statusAlarm.Equals(AlarmStatuses.Alarm, true),
				dtUpdateTime);

			AllStates[StateTypes.Warning].Update(
				statusAlarm.Equals(AlarmStatuses.Warning, true),
				dtUpdateTime);

			AllStates[StateTypes.Normal].Update(
				statusAlarm.Equals(AlarmStatuses.Normal, true),
				dtUpdateTime);

			// Fault turns the error state on but never off, so it stays active until the next
			// contact status clears it.
			if (statusAlarm.InFault())
			{
				AllStates[StateTypes.DataCollectionError].Update(true, dtUpdateTime);
			}

			m_statusAlarm = statusAlarm;
			m_dtLastUpdate = dtUpdateTime;

			EndUpdate();
		}
		#endregion public methods
	}
}
