/*
 * Keeps one flat collection of leaf state statuses in step with the system status and with the
 * alarm-group and real-time-instrument status collections, and passes their changes on as static
 * events. The static constructor hooks a handler to each collection event, then flattens the
 * system status into the leaf collection. When a composite status is added, its child states go
 * into the leaf collection on AddingItem, and the type-specific and general Added events fire on
 * AddedItem. On removal or clearing, the child states are taken out first and the Removed events
 * are raised afterwards. Every event is raised with a null sender, and calling Init is enough to
 * run the static constructor.
 */
using System;

using System.Data.SQLite;

using DortaTra.Core;
using Bribelio.Core;
using Bribelio.Instrumentation;

using DortaTra.DataStructures.Alarming;
using CurrentStatus = DortaTra.DataStructures.Statuses.CurrentStatus;


using DortaTra.DataStructures.Statuses;
using DortaTra.Database.Alarming;
using DortaTra.Database.Instrumentation;
using DortaTra.DataStructures.Instrumentation;




namespace DortaTra.Database.Statuses
{
    public class StatusServices
    {

        #region Static Variables

        
        /// <summary>
        /// Holds only non-composite state statuses; AddStatus is the only place that adds to it and
        /// RemoveStatus the only place that removes from it.
        /// </summary>
        private static CurrentStateStatusCollection s_stateStatuses = new CurrentStateStatusCollection();
        /// <summary>
        /// Static field initializers run in textual order, so this must stay below s_stateStatuses
        /// or the wrapper would be built over null; AllStateStatuses hands this wrapper out instead
        /// of the mutable collection.
        /// </summary>
        private static ReadOnlyCurrentStateStatusCollection s_readOnlyStateStatuses = new ReadOnlyCurrentStateStatusCollection(s_stateStatuses);

        /// <summary>
        /// Created in an initializer so that the static constructor can hook its UpdatedStatus
        /// event and flatten it before any other member is used.
        /// </summary>
        private static CurrentSystemStatus s_systemStatus = new CurrentSystemStatus(new ConfigStatusSystem());

        /// <summary>
        /// The two collections are created in the static constructor so that their handlers are
        /// attached straight after creation, before any caller can add items.
        /// </summary>
        private static CurrentAlarmGroupStatusCollection s_alarmGroupStatuses;
        private static CurrentRealTimeInstrumentStatusCollection s_realTimeInstrumentStatuses;


        #endregion

        /// <summary>
        /// A delegate to indicate when updating the system status
        /// </summary>
        public static event EventHandler<EventArgsCurrentCompositeStateStatus<CurrentSystemStatus>> UpdatedSystemStatus;

        /// <summary>
        /// A delegate to indicate when an alarm group status has been added
        /// </summary>
        public static event EventHandler<EventArgsCurrentCompositeStateStatus<CurrentAlarmGroupStatus>> AddedAlarmGroupStatus;

        /// <summary>
        /// A delegate to indicate when an alarm group status has been removed
        /// </summary>
        public static event EventHandler<EventArgsCurrentCompositeStateStatus<CurrentAlarmGroupStatus>> RemovedAlarmGroupStatus;

        /// <summary>
        /// A delegate to indicate when an alarm group status has been updated
        /// </summary>
        public static event EventHandler<EventArgsCurrentCompositeStateStatus<CurrentAlarmGroupStatus>> UpdatedAlarmGroupStatus;
         
        /// <summary>
        /// A delegate to indicate when an alarm group owned data sets have been updated
        /// </summary>
        public static event EventHandler<EventArgsCurrentCompositeStateStatus<CurrentAlarmGroupStatus>> UpdatedAlarmGroupOwnedDataSets;

        /// <summary>
        /// A delegate to indicate when a real time instrument status has been added
        /// </summary>
        public static event EventHandler<EventArgsCurrentCompositeStateStatus<CurrentRealTimeInstrumentStatus>> AddedRealTimeInstrumentStatus;

        /// <summary>
        /// A delegate to indicate when a real time instrument status has been removed
        /// </summary>
        public static event EventHandler<EventArgsCurrentCompositeStateStatus<CurrentRealTimeInstrumentStatus>> RemovedRealTimeInstrumentStatus;

        /// <summary>
        /// A delegate to indicate when a real time instrument status has been updated
        /// </summary>
        public static event EventHandler<EventArgsCurrentCompositeStateStatus<CurrentRealTimeInstrumentStatus>> UpdatedRealTimeInstrumentStatus;

        /// <summary>
        /// A delegate to indicate when a real time instrument ID has been updated
        /// </summary>
        public static event EventHandler<EventArgsCurrentCompositeStateStatus<CurrentRealTimeInstrumentStatus>> UpdatedRealTimeInstrumentID;
        
        /// <summary>
        /// A delegate to indicate when a status has been added
        /// </summary>
        public static event EventHandler<EventArgsCurrentCompositeStateStatus<CurrentCompositeStateStatus>> AddedStatus;

        /// <summary>
        /// A delegate to indicate when a status has been removed
        /// </summary>
        public static event EventHandler<EventArgsCurrentCompositeStateStatus<CurrentCompositeStateStatus>> RemovedStatus;

        /// <summary>
        /// A delegate to indicate when a status has been updated
        /// </summary>
        public static event EventHandler<EventArgsCurrentCompositeStateStatus<CurrentCompositeStateStatus>> UpdatedStatus;



        
        /// <summary>
        /// By the time this body runs, every field initializer has already run, so s_stateStatuses
        /// exists when AddStatus(s_systemStatus) is called at the end.
        /// </summary>
        static StatusServices()
        {
            s_systemStatus.UpdatedStatus += s_systemStatus_UpdatedStatus;

            s_alarmGroupStatuses = new CurrentAlarmGroupStatusCollection();
            // Flattening is tied to AddingItem and outward notification to AddedItem, so the leaf
            // states are added in a separate step from the announcement.
            s_alarmGroupStatuses.AddingItem += s_alarmGroupStatuses_AddingItem;
            s_alarmGroupStatuses.AddedItem += s_alarmGroupStatuses_AddedItem;
            s_alarmGroupStatuses.RemovedItem += s_alarmGroupStatuses_RemovedItem;
            // The Clearing handler reads the collection's items, so it only does work while those
            // items are still present when the event fires.
            s_alarmGroupStatuses.Clearing += s_alarmGroupStatuses_Clearing;
            s_alarmGroupStatuses.UpdatedStatus += s_alarmGroupStatuses_UpdatedStatus;
            s_alarmGroupStatuses.UpdatedOwnedDataSets += s_alarmGroupStatuses_UpdatedOwnedDataSets;

            s_realTimeInstrumentStatuses = new CurrentRealTimeInstrumentStatusCollection();
            s_realTimeInstrumentStatuses.AddingItem += s_realTimeInstrumentStatuses_AddingItem;
            s_realTimeInstrumentStatuses.AddedItem += s_realTimeInstrumentStatuses_AddedItem;
            s_realTimeInstrumentStatuses.RemovedItem += s_realTimeInstrumentStatuses_RemovedItem;
            s_realTimeInstrumentStatuses.Clearing += s_realTimeInstrumentStatuses_Clearing;
            s_realTimeInstrumentStatuses.UpdatedStatus += s_realTimeInstrumentStatuses_UpdatedStatus;
            s_realTimeInstrumentStatuses.UpdatedCurrentInstrument += s_realTimeInstrumentStatuses_UpdatedCurrentInstrument;


            
            // The system status's states join the leaf collection once, at start-up; no code in
            // this class removes them.
            AddStatus(s_systemStatus);

        }

        /// <summary>
        /// A private constructor means the class is used only through its static members.
        /// </summary>
        private StatusServices()
        { }

        /// <summary>
        ///  A function to add a status
        /// </summary>
        /// <param name="status">CurrentStatus: The status to be added</param>
        private static void AddStatus(CurrentStatus status)
        {
            // A null status is ignored and adds nothing.
            if (status == null)
            {
                return;
            }

            // Without a config the state type cannot be checked, so the status is skipped.
            if (status.Config == null)
            {
                return;
            }

            // A composite status is never stored itself; each entry of AllStates is passed back
            // in, so a composite child would recurse again. For example, a composite with three
            // states adds three leaf entries and none for the parent.
            if (status.Config.StateType.Equals(StateTypes.CompositeState))
            {
                // Assumes that any status whose config is CompositeState is a
                // CurrentCompositeStateStatus; any other runtime type makes this cast throw
                // InvalidCastException.
                CurrentCompositeStateStatus compStatus = (CurrentCompositeStateStatus)status;

                foreach (CurrentStateStatus childState in compStatus.AllStates)
                {
                    AddStatus(childState);
                }
            }
            else
            {
                // Likewise, a status with a non-composite state type must be a CurrentStateStatus,
                // or the cast throws.
                CurrentStateStatus stateStatus = (CurrentStateStatus)status;
                s_stateStatuses.Add(stateStatus);
            }
        }

        /// <summary>
        ///  A function to remove a status
        /// </summary>
        /// <param name="status">CurrentStatus: The status to be removed</param>
        private static void RemoveStatus(CurrentStatus status)
        {
            if (status == null)
            {
                return;
            }

            if (status.Config == null)
            {
                return;
            }

            // Mirrors AddStatus: a composite is walked through its states, and only the leaves are
            // removed.
            if (status.Config.StateType.Equals(StateTypes.CompositeState))
            {
                CurrentCompositeStateStatus compStatus = (CurrentCompositeStateStatus)status;

                foreach (CurrentStateStatus childState in compStatus.AllStates)
                {
                    RemoveStatus(childState);
                }
            }
            else
            {
                // Removal matches on the config's Key rather than on the object, so the entry that
                // is removed is the one stored under that key.
                s_stateStatuses.RemoveByKey(status.Config.Key);
            }
        }
        
        


        #region System Status

        /// <summary>
        /// The sender is the system status that was hooked in the static constructor, so the cast
        /// holds; the specific event fires before the general UpdatedStatus.
        /// </summary>
        private static void s_systemStatus_UpdatedStatus(object sender, EventArgs e) 
        {
            CurrentSystemStatus systemStatus = (CurrentSystemStatus)sender;

            // An event with no subscribers is null, so each raise is guarded to avoid a
            // NullReferenceException.
            if (UpdatedSystemStatus != null)
            {
                UpdatedSystemStatus(null, new EventArgsCurrentCompositeStateStatus<CurrentSystemStatus>(systemStatus));
            }
            if (UpdatedStatus != null)
            {
                UpdatedStatus(null, new EventArgsCurrentCompositeStateStatus<CurrentCompositeStateStatus>(systemStatus));
            }
        }

        #endregion

        #region Alarm Group Statuses

        #region s_alarmGroupStatuses_ Callbacks
        /// <summary>
        /// Puts the group's states into the leaf collection before AddedItem announces the group.
        /// </summary>
        private static void s_alarmGroupStatuses_AddingItem(object sender, EventArgsCurrentCompositeStateStatus<CurrentAlarmGroupStatus> e)
        {
            AddStatus(e.Status);
        }

        /// <summary>
        /// The specific event fires first, then the same status is wrapped again for the general
        /// AddedStatus event.
        /// </summary>
        private static void s_alarmGroupStatuses_AddedItem(object sender, EventArgsCurrentCompositeStateStatus<CurrentAlarmGroupStatus> e)
        {
            if (AddedAlarmGroupStatus != null)
            {
                AddedAlarmGroupStatus(null, e);
            }
            if (AddedStatus != null)
            {
                AddedStatus(null, new EventArgsCurrentCompositeStateStatus<CurrentCompositeStateStatus>(e.Status));
            }
        }

        private static void s_alarmGroupStatuses_RemovedItem(object sender, EventArgsCurrentCompositeStateStatus<CurrentAlarmGroupStatus> e)
        {
            // The leaf states are removed before the events fire, so subscribers to
            // RemovedAlarmGroupStatus no longer find them in AllStateStatuses.
            RemoveStatus(e.Status);

            if (RemovedAlarmGroupStatus != null)
            {
                RemovedAlarmGroupStatus(null, e);
            }
            if (RemovedStatus != null)
            {
                RemovedStatus(null, new EventArgsCurrentCompositeStateStatus<CurrentCompositeStateStatus>(e.Status));
            }
        }

        /// <summary>
        /// Runs the removal handler for each group still in the collection, so every group's states
        /// leave the leaf collection and each group raises its own Removed events.
        /// </summary>
        private static void s_alarmGroupStatuses_Clearing(object sender, EventArgs e)
        {
            CurrentAlarmGroupStatus status = null;


            foreach (CurrentAlarmGroupStatus groupStatus in s_alarmGroupStatuses)
            {
                status = groupStatus;
                // A null sender is passed because the removal handler ignores its sender.
                s_alarmGroupStatuses_RemovedItem(null, new EventArgsCurrentCompositeStateStatus<CurrentAlarmGroupStatus>(status));

            }
        }

        private static void s_alarmGroupStatuses_UpdatedStatus(object sender, EventArgsCurrentCompositeStateStatus<CurrentAlarmGroupStatus> e)
        {
            if (UpdatedAlarmGroupStatus != null)
            {
                UpdatedAlarmGroupStatus(null, e);
            }
            if (UpdatedStatus != null)
            {
                UpdatedStatus(null, new EventArgsCurrentCompositeStateStatus<CurrentCompositeStateStatus>(e.Status));
            }
        }

        /// <summary>
        /// Owned data set changes go only to the specific event; the general UpdatedStatus is not
        /// raised for them.
        /// </summary>
        private static void s_alarmGroupStatuses_UpdatedOwnedDataSets(object sender, EventArgsCurrentCompositeStateStatus<CurrentAlarmGroupStatus> e)
        {
            if (UpdatedAlarmGroupOwnedDataSets != null)
            {
                UpdatedAlarmGroupOwnedDataSets(null, e);
            }
        }





        #endregion

        #endregion

        #region RealTime Instrument Statuses

        #region s_realTimeInstrumentStatuses_ Callbacks
        /// <summary>
        /// Same flattening as for alarm groups, done before AddedItem announces the instrument
        /// status.
        /// </summary>
        private static void s_realTimeInstrumentStatuses_AddingItem(object sender, EventArgsCurrentCompositeStateStatus<CurrentRealTimeInstrumentStatus> e)
        {
            AddStatus(e.Status);
        }

        private static void s_realTimeInstrumentStatuses_AddedItem(object sender, EventArgsCurrentCompositeStateStatus<CurrentRealTimeInstrumentStatus> e)
        {
            if (AddedRealTimeInstrumentStatus != null)
            {
                AddedRealTimeInstrumentStatus(null, e);
            }
            if (AddedStatus != null)
            {
                AddedStatus(null, new EventArgsCurrentCompositeStateStatus<CurrentCompositeStateStatus>(e.Status));
            }
        }

        /// <summary>
        /// Leaf states go first, then the specific and the general Removed events fire, in the same
        /// order as for alarm groups.
        /// </summary>
        private static void s_realTimeInstrumentStatuses_RemovedItem(object sender, EventArgsCurrentCompositeStateStatus<CurrentRealTimeInstrumentStatus> e)
        {
            RemoveStatus(e.Status);

            if (RemovedRealTimeInstrumentStatus != null)
            {
                RemovedRealTimeInstrumentStatus(null, e);
            }
            if (RemovedStatus != null)
            {
                RemovedStatus(null, new EventArgsCurrentCompositeStateStatus<CurrentCompositeStateStatus>(e.Status));
            }
        }

        /// <summary>
        /// Replays the removal handler for each instrument status still present, so the leaf
        /// collection and the Removed events follow a clear.
        /// </summary>
        private static void s_realTimeInstrumentStatuses_Clearing(object sender, EventArgs e)
        {
            CurrentRealTimeInstrumentStatus status = null;

            foreach (CurrentRealTimeInstrumentStatus rtStatus in s_realTimeInstrumentStatuses)
            {
                status = rtStatus;
                s_realTimeInstrumentStatuses_RemovedItem(null, new EventArgsCurrentCompositeStateStatus<CurrentRealTimeInstrumentStatus>(status));

            }
        }

        private static void s_realTimeInstrumentStatuses_UpdatedStatus(object sender, EventArgsCurrentCompositeStateStatus<CurrentRealTimeInstrumentStatus> e)
        {
            if (UpdatedRealTimeInstrumentStatus != null)
            {
                UpdatedRealTimeInstrumentStatus(null, e);
            }
            if (UpdatedStatus != null)
            {
                UpdatedStatus(null, new EventArgsCurrentCompositeStateStatus<CurrentCompositeStateStatus>(e.Status));
            }
        }

        /// <summary>
        /// A change of instrument ID is forwarded only to UpdatedRealTimeInstrumentID, with no
        /// general status event.
        /// </summary>
        private static void s_realTimeInstrumentStatuses_UpdatedCurrentInstrument(object sender, EventArgsCurrentCompositeStateStatus<CurrentRealTimeInstrumentStatus> e)
        {
            if (UpdatedRealTimeInstrumentID != null)
            {
                UpdatedRealTimeInstrumentID(null, e);
            }
        }



        #endregion


        #endregion



        #region Public Functions

        /// <summary>
        /// Initializes the Status Services
        /// </summary>
        public static void Init()
        { 
            // nothing to do here, but will automatically initialize the first time it is called.
        }



        #endregion

        #region Public Properties

        /// <summary>
        /// A read-only collection of all state statuses
        /// </summary>
        public static ReadOnlyCurrentStateStatusCollection AllStateStatuses
        {
            get
            {
                // Returns the read-only wrapper, so callers cannot add or remove leaf states
                // directly.
                return s_readOnlyStateStatuses;
            }
        }

        /// <summary>
        /// The system status
        /// </summary>
        public static CurrentSystemStatus SystemStatus
        {
            get
            {
                return s_systemStatus;
            }
        }

        /// <summary>
        /// A collection of the alarm group statuses
        /// </summary>
        public static CurrentAlarmGroupStatusCollection AlarmGroupStatuses
        {
            get
            {
                // The mutable collection is returned; adding to or removing from it goes through
                // the handlers above, which keep AllStateStatuses in step.
                return s_alarmGroupStatuses;
            }
        }

        /// <summary>
        /// A collection of the real time instrument collection statuses
        /// </summary>
        public static CurrentRealTimeInstrumentStatusCollection RealTimeInstrumentStatuses
        {
            get
            {
                // As with alarm groups, changes made through this collection are flattened or
                // removed by the handlers attached in the static constructor.
                return s_realTimeInstrumentStatuses;
            }
        }

        #endregion
    }
}
