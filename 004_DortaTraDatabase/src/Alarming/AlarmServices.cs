/*
 * Keeps the program's alarm state in static fields: the configured alarm triggers, one alarm
 * status per data set, the predefined acknowledgement messages and the list of unacknowledged
 * alarm log entries. Each of these is mirrored to database tables through the add, remove and
 * clear handlers of its collection. Init loads everything from the database and must run before
 * data sets are added or the timer fires, because only Init and its loaders create the status,
 * predefined-ack and unacked collections. When DataSetServices finishes a data update, the set's
 * newest value is checked against the triggers that apply to it and its per-set status is updated;
 * a changed status writes an alarm_log row, may send a notification and may add an unacknowledged
 * entry. The timer exposed by Timer folds all per-set statuses into the system status and
 * refreshes alarm group statuses flagged by data set or trigger changes, and every change is
 * announced through static events raised with a null sender.
 */
using DortaTra.DataStructures.Alarming;
using DortaTra.DataStructures.DataSets;
using DortaTra.DataStructures.Statuses;
using DortaTra.Database.Database;
using DB = DortaTra.Database.Database.DatabaseServices.DB;
using DortaTra.Database.DataSets;
using DortaTra.Database.Extensions;
using DortaTra.Database.Licensing;
using DortaTra.Database.Properties;
using DortaTra.Database.Statuses;
using Logging;
using DortaTra.Core;
using DortaTra.Core.Notification;
using System;
using System.Collections;
using System.Collections.Generic;
using System.Data;
using System.Linq;
using System.Timers;
using DortaTra.Notification;

namespace DortaTra.Database.Alarming
{
    /// <summary>
    /// Every member is static and the only constructor is private, so callers use the class
    /// directly and events carry no sender object.
    /// </summary>
    public class AlarmServices
    {
        #region Fields

        public const int DefaultTimerInterval = 100;

        /// <summary>
        /// Backing delegates for the public static events; the custom add and remove accessors
        /// combine handlers into these fields, and each raise site checks for null before invoking
        /// with a null sender.
        /// </summary>
        private static EventHandler<EventArgsAlarmAck> AckedAlarmLogEntryEvent;
        private static EventHandler<EventArgsAlarmLogEntry> AddedAlarmLogEntryEvent;
        private static EventHandler<EventArgsConfigAlarmTrigger> AddedAlarmTriggerEvent;
        private static EventHandler<EventArgsConfigAlarmAckPredefined> AddedPredefinedAlarmAckEvent;
        private static EventHandler<EventArgsAlarmLogEntry> AddedUnackedAlarmLogEntryEvent;
        private static EventHandler<EventArgsConfigAlarmTrigger> ModifiedAlarmTriggerEvent;
        private static EventHandler<EventArgsConfigAlarmAckPredefined> ModifiedPredefinedAlarmAckEvent;
        private static EventHandler<EventArgs> RemovedAlarmLogEntriesEvent;
        private static EventHandler<EventArgsConfigAlarmTrigger> RemovedAlarmTriggerEvent;
        private static EventHandler<EventArgsConfigAlarmAckPredefined> RemovedPredefinedAlarmAckEvent;
        private static EventHandler<EventArgsAlarmLogEntry> RemovedUnackedAlarmLogEntryEvent;

        /// <summary>
        /// Set to true whenever the per-set status collection reports an updated alarm status; the
        /// static constructor clears it.
        /// </summary>
        private static bool s_bUpdateSystemStatus;
        /// <summary>
        /// Live trigger collection: its AddingItem handler inserts the trigger row and its
        /// RemovedItem handler deletes it, so adding or removing a trigger here also changes the
        /// database. Init replaces it with a loaded copy and attaches the handlers again.
        /// </summary>
        private static ConfigAlarmTriggerCollection s_colAlarmTriggers;
        /// <summary>
        /// One CurrentStatusDataSet per data set, created only in Init and extended when
        /// DataSetServices adds a data set; enumeration and adds go through dataSetsLock.
        /// </summary>
        private static CurrentStatusDataSetCollection s_colCurrentStatusDataSets;
        /// <summary>
        /// Created by LoadPredefinedAckMessages; its adding and removed handlers insert and delete
        /// rows of alarm_log_ack_predefined.
        /// </summary>
        private static ConfigAlarmAckPredefinedCollection s_colPredefinedAlarmAcks;
        /// <summary>
        /// In-memory mirror of the alarm_log_unacked table, created by LoadUnackedAlarmLogEntries;
        /// adding, removing or clearing entries inserts or deletes the matching rows.
        /// </summary>
        private static AlarmLogEntryCollection s_colUnackedAlarmLogEntries;
        /// <summary>
        /// Periodic update timer; each Elapsed run recomputes the system alarm status and processes
        /// alarm group statuses that were flagged for an update.
        /// </summary>
        private static Timer s_timUpdate;
        private static EventHandler<EventArgsCurrentStatusDataSet> UpdatedAlarmStatusDataSetEvent;
        /// <summary>
        /// Cached notification configuration, loaded in the static constructor and loaded again by
        /// AddAlarmLogEntry when it is null or NotificationServices reports new changes.
        /// </summary>
        static DortaTra.Core.Notification.ConfigNotification notificationConfig = null;
        /// <summary>
        /// Guards DataSetStatuses where it is enumerated or extended, because data sets can be
        /// added from DataSetServices events while the timer or a trigger change is walking the
        /// collection.
        /// </summary>
        private static object dataSetsLock = new object();

        #endregion Fields

        #region Constructors

        /// <summary>
        /// Runs once before first use of the class: it builds an empty trigger collection with its
        /// database handlers, creates the timer and subscribes to data set, acknowledgement and
        /// property events for the life of the process.
        /// </summary>
        static AlarmServices()
        {
            s_colAlarmTriggers = new ConfigAlarmTriggerCollection();
            s_colAlarmTriggers.AddingItem += s_colAlarmTriggers_AddingItem;
            s_colAlarmTriggers.AddedItem += s_colAlarmTriggers_AddedItem;
            s_colAlarmTriggers.RemovedItem += s_colAlarmTriggers_RemovedItem;

            // The timer is given a 1000 ms interval but is not started here; the Timer property
            // lets a caller replace it.
            s_timUpdate = new Timer(1000);
            s_timUpdate.Elapsed += s_timUpdate_Elapsed;

            // Clears the flag that s_colCurrentStatusDataSets_UpdatedAlarmStatus sets.
            if (s_bUpdateSystemStatus)
            {
                s_bUpdateSystemStatus = false;
            }

            // These static subscriptions are never removed, so the handlers stay active for as
            // long as the process runs.
            DataSetServices.AddedDataSet += DataSetServices_AddedDataSet;
            DataSetServices.EndingCurrentDataUpdate += DataSetServices_EndingCurrentDataUpdate;
            DataSetServices.ChangedCurrentDataCollectionType += DataSetServices_ChangedCurrentDataCollectionType;
            // Acknowledgements written by AlarmAckWriter remove the entry from the unacked list
            // and are forwarded as AckedAlarmLogEntry.
            AlarmAckWriter.AckedAlarmLogEntry += new EventHandler<EventArgsAlarmAck>(AlarmAckWriter_AckedAlarmLogEntry);
            // Lets the class empty the unacked list when the alarm_ack_alerts_enable property is
            // switched off.
            PropertyManager.ModifiedProperty += new EventHandler<Properties.EventArgsProperty>(PropertyMngr_ModifiedProperty);
            // Loads the notification configuration once at start-up; AddAlarmLogEntry refreshes it
            // later when needed.
            notificationConfig = Services.NotificationServices.GetConfiguration();
        }

        /// <summary>
        /// Private so that no instance can be created; every member is static.
        /// </summary>
        private AlarmServices()
        {
        }

        #endregion Constructors

        #region Events

        /// <summary>
        /// Raised after AlarmAckWriter reports an acknowledgement and the matching entry has been
        /// removed from UnackedAlarmLogEntries; the writer's event arguments are passed on
        /// unchanged.
        /// </summary>
        public static event EventHandler<EventArgsAlarmAck> AckedAlarmLogEntry
        {
            add { AckedAlarmLogEntryEvent += value; }
            remove { AckedAlarmLogEntryEvent -= value; }
        }

        /// <summary>
        /// Raised at the end of AddAlarmLogEntry once the alarm_log insert succeeded; the argument
        /// carries null when the follow-up id lookup found no row.
        /// </summary>
        public static event EventHandler<EventArgsAlarmLogEntry> AddedAlarmLogEntry
        {
            add { AddedAlarmLogEntryEvent += value; }
            remove { AddedAlarmLogEntryEvent -= value; }
        }

        /// <summary>
        /// Raised from the trigger collection's AddedItem handler, before a group status is created
        /// for a GroupStatus trigger.
        /// </summary>
        public static event EventHandler<EventArgsConfigAlarmTrigger> AddedAlarmTrigger
        {
            add { AddedAlarmTriggerEvent += value; }
            remove { AddedAlarmTriggerEvent -= value; }
        }

        /// <summary>
        /// Raised from the predefined acknowledgement collection's AddedItem handler.
        /// </summary>
        public static event EventHandler<EventArgsConfigAlarmAckPredefined> AddedPredefinedAlarmAck
        {
            add { AddedPredefinedAlarmAckEvent += value; }
            remove { AddedPredefinedAlarmAckEvent -= value; }
        }

        /// <summary>
        /// Raised after the alarm_log_unacked row for the new entry has been inserted.
        /// </summary>
        public static event EventHandler<EventArgsAlarmLogEntry> AddedUnackedAlarmLogEntry
        {
            add { AddedUnackedAlarmLogEntryEvent += value; }
            remove { AddedUnackedAlarmLogEntryEvent -= value; }
        }

        /// <summary>
        /// Raised by UpdateAlarmTrigger after the row was updated and the statuses were
        /// recalculated.
        /// </summary>
        public static event EventHandler<EventArgsConfigAlarmTrigger> ModifiedAlarmTrigger
        {
            add { ModifiedAlarmTriggerEvent += value; }
            remove { ModifiedAlarmTriggerEvent -= value; }
        }

        /// <summary>
        /// Raised by UpdatePredefinedAlarmAck after the message row was updated.
        /// </summary>
        public static event EventHandler<EventArgsConfigAlarmAckPredefined> ModifiedPredefinedAlarmAck
        {
            add { ModifiedPredefinedAlarmAckEvent += value; }
            remove { ModifiedPredefinedAlarmAckEvent -= value; }
        }

        /// <summary>
        /// Raised with EventArgs.Empty when a delete removed at least one alarm_log row; it does
        /// not say which rows were removed.
        /// </summary>
        public static event EventHandler<EventArgs> RemovedAlarmLogEntries
        {
            add { RemovedAlarmLogEntriesEvent += value; }
            remove { RemovedAlarmLogEntriesEvent -= value; }
        }

        /// <summary>
        /// Raised after the trigger's rows were deleted and every data set was evaluated again
        /// without it.
        /// </summary>
        public static event EventHandler<EventArgsConfigAlarmTrigger> RemovedAlarmTrigger
        {
            add { RemovedAlarmTriggerEvent += value; }
            remove { RemovedAlarmTriggerEvent -= value; }
        }

        /// <summary>
        /// Raised only when the database delete removed at least one row.
        /// </summary>
        public static event EventHandler<EventArgsConfigAlarmAckPredefined> RemovedPredefinedAlarmAck
        {
            add { RemovedPredefinedAlarmAckEvent += value; }
            remove { RemovedPredefinedAlarmAckEvent -= value; }
        }

        /// <summary>
        /// Raised once per removed entry, including once for each entry when the whole list is
        /// cleared.
        /// </summary>
        public static event EventHandler<EventArgsAlarmLogEntry> RemovedUnackedAlarmLogEntry
        {
            add { RemovedUnackedAlarmLogEntryEvent += value; }
            remove { RemovedUnackedAlarmLogEntryEvent -= value; }
        }

        /// <summary>
        /// Forwards the status collection's UpdatedAlarmStatus event for any data set whose alarm
        /// status was updated.
        /// </summary>
        public static event EventHandler<EventArgsCurrentStatusDataSet> UpdatedAlarmStatusDataSet
        {
            add { UpdatedAlarmStatusDataSetEvent += value; }
            remove { UpdatedAlarmStatusDataSetEvent -= value; }
        }

        #endregion Events

        #region Properties

        /// <summary>
        /// Changes to this collection are persisted: Add inserts the trigger and its data sources,
        /// and Remove deletes them.
        /// </summary>
        public static ConfigAlarmTriggerCollection AlarmTriggers
        {
            get { return s_colAlarmTriggers; }
        }

        /// <summary>
        /// Null until Init has run.
        /// </summary>
        public static CurrentStatusDataSetCollection DataSetStatuses
        {
            get { return s_colCurrentStatusDataSets; }
        }

        /// <summary>
        /// Null until Init has run LoadPredefinedAckMessages.
        /// </summary>
        public static ConfigAlarmAckPredefinedCollection PredefinedAlarmAcks
        {
            get { return s_colPredefinedAlarmAcks; }
        }

        /// <summary>
        /// Replacing the timer attaches the Elapsed handler to the new instance; the handler is not
        /// detached from the previous one.
        /// </summary>
        public static Timer Timer
        {
            get { return s_timUpdate; }
            set
            {
                // Assigning the current instance again returns here, so the handler is not
                // attached a second time.
                if (value == s_timUpdate)
                {
                    return;
                }
                s_timUpdate = value;
                s_timUpdate.Elapsed += s_timUpdate_Elapsed;
            }
        }

        /// <summary>
        /// Null until Init has run LoadUnackedAlarmLogEntries; while alarm_ack_alerts_enable is
        /// false it stays empty.
        /// </summary>
        public static AlarmLogEntryCollection UnackedAlarmLogEntries
        {
            get { return s_colUnackedAlarmLogEntries; }
        }

        #endregion Properties

        #region Methods

        /// <summary>
        /// Deletes alarm log rows and their acknowledgements older than the start of the given day,
        /// then drops unacked entries from the same range. Returns false only when the alarm_log
        /// delete reports a negative row count.
        /// </summary>
        public static bool DeleteAlarmLogEntries(DateTime dtEnd)
        {
            string sSql = string.Empty;
            int iRowCount = 0;

            // Only the date part counts: for an end time of 15:30 on day D, rows before 00:00 on
            // day D are deleted and a row from 09:00 on day D is kept.
            dtEnd = dtEnd.Date;

            sSql = "DELETE FROM alarm_log WHERE date_time < " + DB.Main.Convert.DateToSql(dtEnd);
            iRowCount = DB.Main.SqlExecute(sSql);
            // A negative count from SqlExecute is treated as failure, and the acknowledgement rows
            // and the in-memory list are then left untouched.
            if (iRowCount < 0)
            {
                return false;
            }

            // Acknowledgements are matched by the time of the alarm they refer to, and the result
            // of this delete is not checked.
            sSql = "DELETE FROM alarm_log_ack WHERE alarm_date_time < " + DB.Main.Convert.DateToSql(dtEnd);
            DB.Main.SqlExecute(sSql);

            // Listeners are told only when the first delete removed at least one row.
            if ((iRowCount > 0) && (RemovedAlarmLogEntriesEvent != null))
            {
                RemovedAlarmLogEntriesEvent.Invoke(null, EventArgs.Empty);
            }

            // Remove items in the unacked collection that fall before the specified date as well.
            foreach (AlarmLogEntry item in UnackedAlarmLogEntries.Cast<AlarmLogEntry>().ToList())
            {
                // The loop walks a copied list from ToList, because removing entries while
                // enumerating the live collection itself would change it during enumeration;
                // entries stamped earlier than the cut-off are removed.
                if ((item != null) && (DateTime.Compare(item.TimeStamp, dtEnd) < 0))
                {
                    // RemoveByEntryID fires the RemovedItem handler, which deletes the
                    // alarm_log_unacked row, raises RemovedUnackedAlarmLogEntry and clears the
                    // unacked state once the list is empty.
                    UnackedAlarmLogEntries.RemoveByEntryID(item.ID);
                }
            }

            // True is returned even when nothing matched the date.
            return true;
        }

        /// <summary>
        /// Empties alarm_log and alarm_log_ack and the unacked list; returns false only when the
        /// alarm_log delete reports a negative count.
        /// </summary>
        public static bool DeleteAllAlarmLogEntries()
        {
            string sSql = string.Empty;
            int iRowCount = 0;

            sSql = "DELETE FROM alarm_log";
            iRowCount = DB.Main.SqlExecute(sSql);
            // On failure the acknowledgements and the unacked list are left as they are.
            if (iRowCount < 0)
            {
                return false;
            }

            sSql = "DELETE FROM alarm_log_ack";
            // The result of the acknowledgement delete is not checked.
            DB.Main.SqlExecute(sSql);

            // The event fires only when alarm log rows were actually removed.
            if ((iRowCount > 0) && (RemovedAlarmLogEntriesEvent != null))
            {
                RemovedAlarmLogEntriesEvent.Invoke(null, EventArgs.Empty);
            }
            // Remove all unacked alarm log entries...
            UnackedAlarmLogEntries.Clear();
            // The Clear call above fires ClearingItems, which deletes each alarm_log_unacked row
            // one by one and sets the unacked alarms state to false before true is returned.
            return true;
        }

        /// <summary>
        /// Looks up the data set configuration by id and passes it on; a null result from the
        /// lookup makes the next overload return false.
        /// </summary>
        public static bool DoesAlarmTriggerApply(ConfigAlarmTrigger cfgTrigger, int iDataSetID)
        {
            return DoesAlarmTriggerApply(cfgTrigger, DataSetServices.Items[iDataSetID]);
        }

        /// <summary>
        /// Uses the units of the data set's current data for the unit check in the full overload.
        /// </summary>
        public static bool DoesAlarmTriggerApply(ConfigAlarmTrigger cfgTrigger, ConfigDataSet cfgDataSet)
        {
            if (cfgDataSet == null)
            {
                return false;
            }
            var currentDataForDataSet = DataSetServices.CurrentData[cfgDataSet.DataSetID];
            return DoesAlarmTriggerApply(cfgTrigger, cfgDataSet, currentDataForDataSet.Units);
        }

        /// <summary>
        /// Decides whether a trigger covers a data set: both must exist, the set must be collecting
        /// continuously, the trigger must be enabled, the set must pass each non-empty filter on
        /// data type, location and aggregate type, and for non-group triggers the set's units must
        /// be convertible to the trigger's units.
        /// </summary>
        public static bool DoesAlarmTriggerApply(ConfigAlarmTrigger cfgTrigger, ConfigDataSet cfgDataSet, Units typeUnits)
        {
            CurrentData objCurrentData = null;

            if (cfgTrigger == null || cfgDataSet == null)
            {
                return false;
            }

            // A trigger whose filter collections are null never applies.
            if (cfgTrigger.DataTypes == null || cfgTrigger.Locations == null || cfgTrigger.AggregateTypes == null)
            {
                return false;
            }

            // Without current data, or when collection is not continuous, the trigger does not
            // apply, so stopped or non-continuous sets are never evaluated against limits.
            objCurrentData = DataSetServices.CurrentData[cfgDataSet.DataSetID];
            if (objCurrentData == null)
            {
                return false;
            }

            if (objCurrentData.DataCollectionType.NotEquals(DataCollectionTypes.Continuous))
            {
                return false;
            }

            if (!cfgTrigger.Enabled)
            {
                return false;
            }

            // An empty filter collection matches everything; for example, a trigger with no data
            // types and locations {3} applies to a matching set at location 3 but not to one at
            // location 5.
            if (cfgTrigger.DataTypes.Count > 0)
            {
                if (cfgTrigger.DataTypes.GetByDataType(cfgDataSet.DataType) == null)
                {
                    return false;
                }
            }

            if (cfgTrigger.Locations.Count > 0)
            {
                if (cfgTrigger.Locations.GetByLocationID(cfgDataSet.LocationID) == null)
                {
                    return false;
                }
            }

            if (cfgTrigger.AggregateTypes.Count > 0)
            {
                if (cfgTrigger.AggregateTypes.GetByAggregateType(cfgDataSet.AggregateType) == null)
                {
                    return false;
                }
            }

            // Group status triggers only group data sets and compare no values, so they skip the
            // unit check that limit triggers need for converting readings.
            if (!cfgTrigger.TriggerType.Equals(AlarmTriggerTypes.GroupStatus))
            {
                // A limit trigger in units that the set's units cannot be converted into cannot
                // compare values, so it does not apply.
                if (!UnitServices.CanConvert(typeUnits, cfgTrigger.Units))
                {
                    return false;
                }
            }

            return true;
        }

        /// <summary>
        /// Loads the alarm state from the database: triggers with their limits and data sources, a
        /// status entry for each data set, the unacked entries and predefined acknowledgements,
        /// then the system status and the data sets owned by each alarm group. It must run before
        /// the per-set status and unacked collections are used.
        /// </summary>
        public static void Init()
        {
            ConfigAlarmTriggerCollection colAlarmTriggers = null;
            ConfigAlarmTrigger cfgTrigger = null;
            ConfigAlarmTriggerLimit cfgLimit = null;
            IDataReader reader = null;
            string sSql = string.Empty;

            // Fresh collections with their handlers are set up first, so that on a failed query
            // below the class is left with empty, working collections.
            s_colAlarmTriggers = new ConfigAlarmTriggerCollection();
            s_colAlarmTriggers.AddingItem += s_colAlarmTriggers_AddingItem;
            s_colAlarmTriggers.AddedItem += s_colAlarmTriggers_AddedItem;
            s_colAlarmTriggers.RemovedItem += s_colAlarmTriggers_RemovedItem;

            s_colCurrentStatusDataSets = new CurrentStatusDataSetCollection();
            s_colCurrentStatusDataSets.UpdatedAlarmStatus += new EventHandler<EventArgsCurrentStatusDataSet>(s_colCurrentStatusDataSets_UpdatedAlarmStatus);

            // The column order of this query fixes the reader indexes 0 to 17 used below.
            sSql = "SELECT id" +
                         ", name" +
                         ", trigger_type" +
                         ", enabled" +
                         ", units" +
                         ", alarm_high_enabled" +
                         ", alarm_high_value" +
                         ", alarm_low_enabled" +
                         ", alarm_low_value" +
                         ", warning_high_enabled" +
                         ", warning_high_value" +
                         ", warning_low_enabled" +
                         ", warning_low_value" +
                         ", alarm_delay_X_count" +
                         ", alarm_delay_Y_totalcount" +
                         ", alarm_delay_include_alarms" +
                         ", alarm_delay_include_warnings" +
                         ", alarm_delay_include_faults" +
                 " FROM alarm_trigger";

            reader = DB.Main.SqlSelect(sSql);
            if (reader == null)
            {
                // Without a reader Init stops here, and the unacked entries, predefined
                // acknowledgements, system status and group memberships are not loaded.
                return;
            }

            colAlarmTriggers = new ConfigAlarmTriggerCollection();
            if (colAlarmTriggers != null)
            {
                while (reader.Read())
                {
                    // A null trigger_type loads as DataLimits; sSql is reused here as a temporary
                    // holder for the type text.
                    if (reader.IsDBNull(2))
                    {
                        sSql = "DataLimits";
                    }
                    else
                    {
                        sSql = reader.GetString(2);
                    }

                    cfgTrigger = new ConfigAlarmTrigger(new AlarmTriggerType(sSql));
                    // Booleans are stored as bytes, and any non-zero value reads as true.
                    cfgTrigger.AlarmTriggerID = reader.GetInt32(0);
                    cfgTrigger.Name = reader.GetString(1);
                    cfgTrigger.Enabled = (reader.GetByte(3) != 0);
                    cfgTrigger.Units = new Units(reader.GetString(4));

                    // Only limits that the trigger type provides are filled; a trigger type
                    // without a given limit simply leaves those columns unused.
                    cfgLimit = cfgTrigger.Limits[AlarmLimitTypes.AlarmHigh];
                    if (cfgLimit != null)
                    {
                        cfgLimit.Enabled = (reader.GetByte(5) != 0);
                        cfgLimit.Value = reader.GetDouble(6);
                    }

                    cfgLimit = cfgTrigger.Limits[AlarmLimitTypes.AlarmLow];
                    if (cfgLimit != null)
                    {
                        cfgLimit.Enabled = (reader.GetByte(7) != 0);
                        cfgLimit.Value = reader.GetDouble(8);
                    }

                    cfgLimit = cfgTrigger.Limits[AlarmLimitTypes.WarningHigh];
                    if (cfgLimit != null)
                    {
                        cfgLimit.Enabled = (reader.GetByte(9) != 0);
                        cfgLimit.Value = reader.GetDouble(10);
                    }

                    cfgLimit = cfgTrigger.Limits[AlarmLimitTypes.WarningLow];
                    if (cfgLimit != null)
                    {
                        cfgLimit.Enabled = (reader.GetByte(11) != 0);
                        cfgLimit.Value = reader.GetDouble(12);
                    }

                    // The delay columns may be NULL, and in that case the trigger keeps the
                    // defaults from its constructor.
                    if (!reader.IsDBNull(13))
                        cfgTrigger.AlarmDelayCount = reader.GetInt32(13);

                    if (!reader.IsDBNull(14))
                        cfgTrigger.AlarmDelayTotalCount = reader.GetInt32(14);

                    if (!reader.IsDBNull(15))
                        cfgTrigger.AlarmDelayIncludeAlarms = (reader.GetByte(15) != 0);
                    if (!reader.IsDBNull(16))
                        cfgTrigger.AlarmDelayIncludeWarnings = (reader.GetByte(16) != 0);
                    if (!reader.IsDBNull(17))
                        cfgTrigger.AlarmDelayIncludeFaults = (reader.GetByte(17) != 0);

                    // Locations, data types and aggregate types come from
                    // alarm_trigger_data_source.
                    LoadAlarmTriggerDataSources(cfgTrigger);

                    // Flags are cleared so the loaded trigger counts as saved and unchanged. The
                    // local collection has no handlers attached, so this Add does not insert the
                    // trigger into the database again.
                    cfgTrigger.IsNew = false;
                    cfgTrigger.WasModified = false;
                    colAlarmTriggers.Add(cfgTrigger);

                    // Because the AddedItem handler is not attached during loading, the group
                    // status entry for a GroupStatus trigger is created here instead.
                    if (cfgTrigger.TriggerType.Equals(AlarmTriggerTypes.GroupStatus))
                    {
                        var objAlarmGroupStatus = new CurrentAlarmGroupStatus(new ConfigStatusAlarmGroup(cfgTrigger.AlarmTriggerID));
                        StatusServices.AlarmGroupStatuses.Add(objAlarmGroupStatus);
                    }
                }
            }

            reader.Close();
            reader.Dispose();

            // The loaded collection becomes the live one, and the database handlers are attached
            // only now, after loading is finished.
            s_colAlarmTriggers = colAlarmTriggers;
            s_colAlarmTriggers.AddingItem += s_colAlarmTriggers_AddingItem;
            s_colAlarmTriggers.AddedItem += s_colAlarmTriggers_AddedItem;
            s_colAlarmTriggers.RemovedItem += s_colAlarmTriggers_RemovedItem;

            // The status collection is built again here, discarding the one created at the top of
            // Init, and is filled with one entry per configured data set.
            s_colCurrentStatusDataSets = new CurrentStatusDataSetCollection();
            s_colCurrentStatusDataSets.UpdatedAlarmStatus += new EventHandler<EventArgsCurrentStatusDataSet>(s_colCurrentStatusDataSets_UpdatedAlarmStatus);

            if (s_colCurrentStatusDataSets != null)
            {
                foreach (ConfigDataSet item in DataSetServices.Items)
                {
                    if (item != null)
                    {
                        s_colCurrentStatusDataSets.Add(new CurrentStatusDataSet(item.DataSetID));
                    }
                }
            }

            // Unacked entries and predefined acknowledgements are loaded before the system status
            // is computed from the fresh per-set statuses.
            LoadUnackedAlarmLogEntries();
            LoadPredefinedAckMessages();

            UpdateSystemAlarmStatus();

            // UpdateAlarmGroupOwnedDataSets returns early for triggers without a group status
            // entry, so only GroupStatus triggers get their owned data sets here.
            foreach (ConfigAlarmTrigger trigger in s_colAlarmTriggers)
            {
                cfgTrigger = trigger;
                UpdateAlarmGroupOwnedDataSets(cfgTrigger);
            }
        }

        /// <summary>
        /// Returns false when another trigger already has the name, ignoring case, or when the name
        /// is null; the trigger whose id equals iIgnoreAlarmTriggerID is skipped so an edited
        /// trigger can keep its own name.
        /// </summary>
        public static bool IsAlarmTriggerNameUnique(string sName, int iIgnoreAlarmTriggerID)
        {
            ConfigAlarmTrigger cfgDataType = null;

            if (sName == null)
            {
                return false;
            }

            // Both sides are lowered before comparing: with an existing trigger "pump" of id 7,
            // "Pump" passes when 7 is ignored and fails when 0 is ignored.
            sName = sName.ToLower();
            foreach (object colItem in AlarmTriggers)
            {
                cfgDataType = (ConfigAlarmTrigger)colItem;
                if ((cfgDataType != null) && (iIgnoreAlarmTriggerID != cfgDataType.AlarmTriggerID) && (cfgDataType.Name.ToLower().Equals(sName)))
                {
                    return false;
                }
            }

            return true;
        }

        /// <summary>
        /// Writes a Modify log line for each difference between the edited and saved copy of a
        /// trigger. Name and enabled state are compared for every trigger type; DataLimits triggers
        /// also compare data type, aggregate type, units, limits and delay settings, GroupStatus
        /// triggers compare their data type selection, and both compare locations.
        /// </summary>
        public static void LogChanges(ConfigAlarmTrigger cfgTriggerNew, ConfigAlarmTrigger cfgTriggerOld)
        {
            ConfigAlarmTriggerSourceDataType cfgDataTypeNew = null;
            ConfigAlarmTriggerSourceDataType cfgDataTypeOld = null;
            ConfigAlarmTriggerSourceAggregateType cfgAggrTypeNew = null;
            ConfigAlarmTriggerSourceAggregateType cfgAggrTypeOld = null;
            ConfigAlarmTriggerSourceLocation cfgSourceLocNew = null;
            ConfigAlarmTriggerSourceLocation cfgSourceLocOld = null;
            ConfigAlarmTriggerLimit cfgLimitNew = null;
            ConfigAlarmTriggerLimit cfgLimitOld = null;
            string sLogEntry = string.Empty;

            if (cfgTriggerNew == null || cfgTriggerOld == null)
            {
                return;
            }

            // Copies of different triggers are not compared.
            if (cfgTriggerNew.AlarmTriggerID != cfgTriggerOld.AlarmTriggerID)
            {
                return;
            }

            if (cfgTriggerNew.Name.Equals(cfgTriggerOld.Name) == false)
            {
                sLogEntry = string.Format(Strings.LogAlarmTriggerNameChanged, cfgTriggerOld.Name, cfgTriggerNew.Name);
                LogServices.Write(LogEntryType.Modify, sLogEntry, false);
            }

            if (cfgTriggerNew.Enabled != cfgTriggerOld.Enabled)
            {
                // The enabled state is passed to the format string as 1 or -1.
                sLogEntry = string.Format(Strings.LogAlarmTriggerEnableChanged, Core.Eval.IIf(cfgTriggerNew.Enabled, 1, -1), cfgTriggerNew.Name);
                LogServices.Write(LogEntryType.Modify, sLogEntry, false);
            }

            if (cfgTriggerNew.TriggerType.Equals(AlarmTriggerTypes.DataLimits))
            {
                if (cfgTriggerNew.DataTypes != null && cfgTriggerOld.DataTypes != null)
                {
                    // For limit triggers only the first data type and first aggregate type are
                    // compared.
                    cfgDataTypeNew = cfgTriggerNew.DataTypes[0];
                    cfgDataTypeOld = cfgTriggerOld.DataTypes[0];
                    if (cfgDataTypeNew != null && cfgDataTypeOld != null)
                    {
                        if (cfgDataTypeNew.DataType.Equals(cfgDataTypeOld.DataType) == false)
                        {
                            string sDataTypeNew = cfgDataTypeNew.DataType.FullName;
                            string sDataTypeOld = cfgDataTypeOld.DataType.FullName;
                            sLogEntry = string.Format(Strings.LogAlarmTriggerDataTypeChanged, sDataTypeOld, sDataTypeNew, cfgTriggerNew.Name);
                            LogServices.Write(LogEntryType.Modify, sLogEntry, false);
                        }
                    }
                }

                if (cfgTriggerNew.AggregateTypes != null && cfgTriggerOld.AggregateTypes != null)
                {
                    cfgAggrTypeNew = cfgTriggerNew.AggregateTypes[0];
                    cfgAggrTypeOld = cfgTriggerOld.AggregateTypes[0];
                    if (cfgAggrTypeNew != null && cfgAggrTypeOld != null)
                    {
                        // A change is not logged when the new aggregate type is None.
                        if (cfgAggrTypeNew.AggregateType.Equals(AggregateFunctionTypes.None) == false)
                        {
                            if (cfgAggrTypeNew.AggregateType.Equals(cfgAggrTypeOld.AggregateType) == false)
                            {
                                sLogEntry = string.Format(Convert.ToString(Strings.LogAlarmTriggerAggregateTypeChanged), cfgAggrTypeOld.AggregateType.Name, cfgAggrTypeNew.AggregateType.Name, cfgTriggerNew.Name);
                                LogServices.Write(LogEntryType.Modify, sLogEntry, false);
                            }
                        }
                    }
                }

                if (cfgTriggerNew.Units.Equals(cfgTriggerOld.Units) == false)
                {
                    sLogEntry = string.Format(Convert.ToString(Strings.LogAlarmTriggerUnitsChanged), cfgTriggerOld.Units.NameLong, cfgTriggerNew.Units.NameLong, cfgTriggerNew.Name);
                    LogServices.Write(LogEntryType.Modify, sLogEntry, false);
                }

                if (cfgTriggerNew.Limits != null && cfgTriggerOld.Limits != null)
                {
                    foreach (object colItem in cfgTriggerNew.Limits)
                    {
                        cfgLimitNew = (ConfigAlarmTriggerLimit)colItem;
                        if (cfgLimitNew != null)
                        {
                            // Limits are matched by their type, and a limit type missing from the
                            // old copy produces no entry.
                            cfgLimitOld = cfgTriggerOld.Limits[cfgLimitNew.Type];
                            if (cfgLimitOld != null)
                            {
                                if (cfgLimitNew.Enabled != cfgLimitOld.Enabled)
                                {
                                    sLogEntry = string.Format(Strings.LogAlarmTriggerLimitEnableChanged, Core.Eval.IIf(cfgLimitNew.Enabled, 1, -1), cfgLimitNew.Type.Name, cfgTriggerNew.Name);
                                    LogServices.Write(LogEntryType.Modify, sLogEntry, false);
                                }

                                if (cfgLimitNew.Value != cfgLimitOld.Value)
                                {
                                    // Limit values are logged with three decimals.
                                    sLogEntry = string.Format(Strings.LogAlarmTriggerLimitValueChanged, cfgLimitNew.Type.Name, cfgLimitOld.Value.ToString("0.000"), cfgLimitNew.Value.ToString("0.000"), cfgTriggerNew.Name);
                                    LogServices.Write(LogEntryType.Modify, sLogEntry, false);
                                }
                            }
                        }
                    }
                }

                // The X and Y delay counts reuse the limit value message, with label strings in
                // place of a limit name.
                if (cfgTriggerNew.AlarmDelayCount != cfgTriggerOld.AlarmDelayCount)
                {
                    sLogEntry = string.Format(Strings.LogAlarmTriggerLimitValueChanged, Strings.LogAlarmTriggerXStatusFlags, cfgTriggerOld.AlarmDelayCount, cfgTriggerNew.AlarmDelayCount, cfgTriggerNew.Name);
                    LogServices.Write(LogEntryType.Modify, sLogEntry, false);
                }

                if (cfgTriggerNew.AlarmDelayTotalCount != cfgTriggerOld.AlarmDelayTotalCount)
                {
                    sLogEntry = string.Format(Strings.LogAlarmTriggerLimitValueChanged, Strings.LogAlarmTriggerYSamples, cfgTriggerOld.AlarmDelayTotalCount, cfgTriggerNew.AlarmDelayTotalCount, cfgTriggerNew.Name);
                    LogServices.Write(LogEntryType.Modify, sLogEntry, false);
                }

                // The include flags reuse the limit enable message, passing 1 or -1 like the
                // enabled state above.
                if (cfgTriggerNew.AlarmDelayIncludeAlarms != cfgTriggerOld.AlarmDelayIncludeAlarms)
                {
                    sLogEntry = string.Format(Strings.LogAlarmTriggerLimitEnableChanged, Core.Eval.IIf(cfgTriggerNew.AlarmDelayIncludeAlarms, 1, -1), Strings.LogAlarmTriggerIncludeAlarms, cfgTriggerNew.Name);
                    LogServices.Write(LogEntryType.Modify, sLogEntry, false);
                }

                if (cfgTriggerNew.AlarmDelayIncludeWarnings != cfgTriggerOld.AlarmDelayIncludeWarnings)
                {
                    sLogEntry = string.Format(Strings.LogAlarmTriggerLimitEnableChanged, Core.Eval.IIf(cfgTriggerNew.AlarmDelayIncludeWarnings, 1, -1), Strings.LogAlarmTriggerIncludeWarnings, cfgTriggerNew.Name);
                    LogServices.Write(LogEntryType.Modify, sLogEntry, false);
                }

                if (cfgTriggerNew.AlarmDelayIncludeFaults != cfgTriggerOld.AlarmDelayIncludeFaults)
                {
                    sLogEntry = string.Format(Strings.LogAlarmTriggerLimitEnableChanged, Core.Eval.IIf(cfgTriggerNew.AlarmDelayIncludeFaults, 1, -1), Strings.LogAlarmTriggerIncludeFaults, cfgTriggerNew.Name);
                    LogServices.Write(LogEntryType.Modify, sLogEntry, false);
                }
            }
            else if (cfgTriggerNew.TriggerType.Equals(AlarmTriggerTypes.GroupStatus))
            {
                // For group triggers an empty data type list means all data types, so switching
                // between empty and non-empty is logged as selecting all or selecting specific
                // types.
                if (cfgTriggerNew.DataTypes != null && cfgTriggerOld.DataTypes != null)
                {
                    if (cfgTriggerNew.DataTypes.Count == 0 && cfgTriggerOld.DataTypes.Count > 0)
                    {
                        sLogEntry = string.Format(Strings.LogAlarmTriggerDataTypesSelectedAll, cfgTriggerNew.Name);
                        LogServices.Write(LogEntryType.Modify, sLogEntry, false);
                    }
                    else if (cfgTriggerOld.DataTypes.Count == 0 && cfgTriggerNew.DataTypes.Count > 0)
                    {
                        sLogEntry = string.Format(Strings.LogAlarmTriggerDataTypesSelected, cfgTriggerNew.Name);
                        LogServices.Write(LogEntryType.Modify, sLogEntry, false);
                    }

                    // Each data type only in the new list is logged as added and each only in the
                    // old list as removed; with old {A, B} and new {B, C}, C is added and A
                    // removed.
                    if (cfgTriggerNew.DataTypes.Count > 0)
                    {
                        foreach (object colItem in cfgTriggerNew.DataTypes)
                        {
                            cfgDataTypeNew = (ConfigAlarmTriggerSourceDataType)colItem;
                            if (cfgDataTypeNew != null)
                            {
                                if (cfgTriggerOld.DataTypes.GetByDataType(cfgDataTypeNew.DataType) == null)
                                {
                                    sLogEntry = string.Format(Strings.LogAlarmTriggerDataTypeAdded, cfgDataTypeNew.DataType.FullName, cfgTriggerNew.Name);
                                    LogServices.Write(LogEntryType.Modify, sLogEntry, false);
                                }
                            }
                        }

                        foreach (object colItem in cfgTriggerOld.DataTypes)
                        {
                            cfgDataTypeOld = (ConfigAlarmTriggerSourceDataType)colItem;
                            if (cfgDataTypeOld != null)
                            {
                                if (cfgTriggerNew.DataTypes.GetByDataType(cfgDataTypeOld.DataType) == null)
                                {
                                    sLogEntry = string.Format(Strings.LogAlarmTriggerDataTypeRemoved, cfgDataTypeOld.DataType.FullName, cfgTriggerNew.Name);
                                    LogServices.Write(LogEntryType.Modify, sLogEntry, false);
                                }
                            }
                        }
                    }
                }
            }

            // Locations use the same rule as group data types, with an empty list meaning all
            // locations, and apply to every trigger type.
            if (cfgTriggerNew.Locations != null && cfgTriggerOld.Locations != null)
            {
                if (cfgTriggerNew.Locations.Count == 0 && cfgTriggerOld.Locations.Count > 0)
                {
                    sLogEntry = string.Format(Strings.LogAlarmTriggerLocationsSelectedAll, cfgTriggerNew.Name);
                    LogServices.Write(LogEntryType.Modify, sLogEntry, false);
                }
                else if (cfgTriggerOld.Locations.Count == 0 && cfgTriggerNew.Locations.Count > 0)
                {
                    sLogEntry = string.Format(Strings.LogAlarmTriggerLocationsSelected, cfgTriggerNew.Name);
                    LogServices.Write(LogEntryType.Modify, sLogEntry, false);
                }

                if (cfgTriggerNew.Locations.Count > 0)
                {
                    foreach (object colItem in cfgTriggerNew.Locations)
                    {
                        cfgSourceLocNew = (ConfigAlarmTriggerSourceLocation)colItem;
                        if (cfgSourceLocNew != null)
                        {
                            if (cfgTriggerOld.Locations.GetByLocationID(cfgSourceLocNew.LocationID) == null)
                            {
                                sLogEntry = string.Format(Strings.LogAlarmTriggerLocationAdded, cfgSourceLocNew.LocationName(), cfgTriggerNew.Name);
                                LogServices.Write(LogEntryType.Modify, sLogEntry, false);
                            }
                        }
                    }

                    foreach (object colItem in cfgTriggerOld.Locations)
                    {
                        cfgSourceLocOld = (ConfigAlarmTriggerSourceLocation)colItem;
                        if (cfgSourceLocOld != null)
                        {
                            if (cfgTriggerNew.Locations.GetByLocationID(cfgSourceLocOld.LocationID) == null)
                            {
                                sLogEntry = string.Format(Strings.LogAlarmTriggerLocationRemoved, cfgSourceLocOld.LocationName(), cfgTriggerNew.Name);
                                LogServices.Write(LogEntryType.Modify, sLogEntry, false);
                            }
                        }
                    }
                }
            }
        }

        /// <summary>
        /// Logs a Modify line when an acknowledgement message text changed; null arguments produce
        /// no entry.
        /// </summary>
        public static void LogChanges(ConfigAlarmAckPredefined cfgAckNew, ConfigAlarmAckPredefined cfgAckOld)
        {
            string sLogEntry = string.Empty;

            if (cfgAckNew == null || cfgAckOld == null)
            {
                return;
            }

            if (cfgAckNew.Message.Equals(cfgAckOld.Message) == false)
            {
                sLogEntry = string.Format(Strings.LogPredefinedAlarmAckMessageChanged, cfgAckOld.Message, cfgAckNew.Message);
                LogServices.Write(LogEntryType.Modify, sLogEntry, false);
            }
        }

        /// <summary>
        /// Writes the edited trigger with this id back to alarm_trigger and, if a row was updated,
        /// saves its data sources and recalculates statuses. Returns false when the id is not in
        /// AlarmTriggers, when building the statement throws, or when no row was updated.
        /// </summary>
        public static bool UpdateAlarmTrigger(int iAlarmTriggerID)
        {
            ConfigAlarmTrigger cfgTrigger = null;
            string sSql = string.Empty;

            cfgTrigger = s_colAlarmTriggers[iAlarmTriggerID];
            if (cfgTrigger == null)
            {
                return false;
            }

            // Building the statement reads the four limits by type, so any exception while
            // building it is logged and the method returns false.
            try
            {
                // The trigger type is not part of the update, so a stored trigger keeps the type
                // it was inserted with.
                sSql = "UPDATE alarm_trigger" +
                       " SET name = " + DB.Main.Convert.StringToSql(cfgTrigger.Name) +
                        ", enabled = " + DB.Main.Convert.BoolToSql(cfgTrigger.Enabled) +
                        ", units = " + DB.Main.Convert.StringToSql(cfgTrigger.Units.TypeString) +

                        ", alarm_high_enabled = " + DB.Main.Convert.BoolToSql(cfgTrigger.Limits[AlarmLimitTypes.AlarmHigh].Enabled) +
                        ", alarm_low_enabled = " + DB.Main.Convert.BoolToSql(cfgTrigger.Limits[AlarmLimitTypes.AlarmLow].Enabled) +
                        ", warning_high_enabled = " + DB.Main.Convert.BoolToSql(cfgTrigger.Limits[AlarmLimitTypes.WarningHigh].Enabled) +
                        ", warning_low_enabled = " + DB.Main.Convert.BoolToSql(cfgTrigger.Limits[AlarmLimitTypes.WarningLow].Enabled) +

                        ", alarm_high_value = " + DB.Main.Convert.FloatToSql((float)cfgTrigger.Limits[AlarmLimitTypes.AlarmHigh].Value) +
                        ", alarm_low_value = " + DB.Main.Convert.FloatToSql((float)cfgTrigger.Limits[AlarmLimitTypes.AlarmLow].Value) +
                        ", warning_high_value = " + DB.Main.Convert.FloatToSql(cfgTrigger.Limits[AlarmLimitTypes.WarningHigh].Value) +
                        ", warning_low_value = " + DB.Main.Convert.FloatToSql((float)cfgTrigger.Limits[AlarmLimitTypes.WarningLow].Value) +
                        ", alarm_delay_X_count = " + cfgTrigger.AlarmDelayCount.ToString() +
                        ", alarm_delay_Y_totalcount = " + cfgTrigger.AlarmDelayTotalCount.ToString() +
                        ", alarm_delay_include_alarms = " + DB.Main.Convert.BoolToSql(cfgTrigger.AlarmDelayIncludeAlarms) +
                        ", alarm_delay_include_warnings = " + DB.Main.Convert.BoolToSql(cfgTrigger.AlarmDelayIncludeWarnings) +
                        ", alarm_delay_include_faults = " + DB.Main.Convert.BoolToSql(cfgTrigger.AlarmDelayIncludeFaults) +
                       " WHERE id = " + cfgTrigger.AlarmTriggerID;
            }
            catch (Exception exc)
            {
                DiagnosticServices.Log(exc);
                return false;
            }

            if (DB.Main.SqlExecute(sSql) > 0)
            {
                // Data source rows are saved only after the trigger row was written.
                UpdateAlarmTriggerDataSources(cfgTrigger);
                cfgTrigger.IsNew = false;
                cfgTrigger.WasModified = false;
                // Group triggers need their owned data sets rebuilt, while limit triggers require
                // every data set to be evaluated again against the new limits.
                if (cfgTrigger.TriggerType.Equals(AlarmTriggerTypes.GroupStatus))
                {
                    UpdateAlarmGroupOwnedDataSets(cfgTrigger);
                }
                else
                {
                    UpdateCurrentStatusOnAlarmTriggerChange();
                }
                if (ModifiedAlarmTriggerEvent != null)
                {
                    ModifiedAlarmTriggerEvent.Invoke(null, new EventArgsConfigAlarmTrigger(cfgTrigger));
                }

                return true;
            }

            return false;
        }

        /// <summary>
        /// Writes the message of the predefined acknowledgement with this id; returns false when
        /// the id is unknown, building the statement fails, or no row was updated.
        /// </summary>
        public static bool UpdatePredefinedAlarmAck(Guid guidPredefinedAckID)
        {
            ConfigAlarmAckPredefined cfgAck = null;
            string sSql = string.Empty;

            cfgAck = PredefinedAlarmAcks[guidPredefinedAckID];
            if (cfgAck == null)
            {
                return false;
            }

            try
            {
                // The Guid id is stored and matched as its string form.
                sSql = "UPDATE alarm_log_ack_predefined SET message = " + DB.Main.Convert.StringToSql(cfgAck.Message) + " WHERE id = " + DB.Main.Convert.StringToSql(cfgAck.ID.ToString());
            }
            catch (Exception exc)
            {
                DiagnosticServices.Log(exc);
                return false;
            }

            if (DB.Main.SqlExecute(sSql) > 0)
            {
                cfgAck.IsNew = false;
                cfgAck.WasModified = false;

                if (ModifiedPredefinedAlarmAckEvent != null)
                {
                    ModifiedPredefinedAlarmAckEvent.Invoke(null, new EventArgsConfigAlarmAckPredefined(cfgAck));
                }

                return true;
            }

            return false;
        }

        /// <summary>
        /// Writes one alarm_log row for a data set whose alarm or fault state just changed and
        /// builds its message from both changes. With doUpdate true it may also add an
        /// unacknowledged entry; with false the message is tagged as delayed and no unacked entry
        /// is made. A notification is sent for eligible sets.
        /// </summary>
        private static void AddAlarmLogEntry(CurrentStatusDataSet objCurrentStatus, ConfigAlarmTriggerLimit cfgLimit, bool doUpdate = true)
        {
            IDataReader reader = null;
            CurrentData objCurrentData = null;
            CurrentStateStatus objCurrentStateStatus = null;
            ConfigAlarmTrigger cfgTrigger = null;
            AlarmLogEntry objEntry = null;
            string sSql = string.Empty;
            string sMessage = string.Empty;
            double dblValue = 0;

            if (objCurrentStatus == null)
            {
                return;
            }

            sMessage = string.Empty;
            // The message part for the alarm state is built only when the current status differs
            // from the last one.
            if (objCurrentStatus.AlarmStatus.Equals(objCurrentStatus.LastAlarmStatus, true) == false)
            {
                // Alarm status has changed...
                if (objCurrentStatus.AlarmStatus.Equals(AlarmStatuses.Unknown))
                {
                    // Unknown is the status set when data collection stopped.
                    sMessage = Strings.AlarmLogDataCollectionStopped;
                }
                else if (objCurrentStatus.AlarmStatus.Equals(AlarmStatuses.Normal, true))
                {
                    sMessage = Strings.AlarmLogReturnedToNormal;
                    if (objCurrentStatus.AlarmDelayEnabled)
                    {
                        // In this case, we are going back to normal operation... only show what
                        // delay settings existed when we were in a alarm state
                        sMessage += " " + Core.Eval.IIf(doUpdate, string.Empty, Strings.AlarmDelayed);
                        // The delay figures come from the per-set status and are filled into the
                        // AlarmDelaySettings format.
                        sMessage += " " + String.Format(Strings.AlarmDelaySettings, objCurrentStatus.StatusesInAlarm, objCurrentStatus.AlarmDelayYSamples, objCurrentStatus.AlarmDelayXStatusFlags, objCurrentStatus.AlarmDelayYSamples);
                    }
                }
                else if (objCurrentStatus.AlarmStatus.CompareTo(AlarmStatuses.Normal, true) > 0 && cfgLimit != null)
                {
                    // Above-normal states need a limit; without one, or without current data,
                    // configuration or trigger, this part of the message stays empty.
                    objCurrentData = DataSetServices.CurrentData[objCurrentStatus.DataSetID];
                    cfgTrigger = AlarmTriggers[cfgLimit.AlarmTriggerID];
                    if ((objCurrentData != null) && (objCurrentData.Config != null) && (cfgTrigger != null))
                    {
                        // The reading is converted to the trigger's units and formatted with the
                        // decimal format of the data type, so it matches the limit value it is
                        // compared against.
                        dblValue = UnitServices.Convert(objCurrentData.DataPoint.Value, objCurrentData.Units, cfgTrigger.Units);
                        sMessage = string.Format(Strings.AlarmLogXExceededLimitY, dblValue.ToString(cfgTrigger.Units.get_DecimalFormat(objCurrentData.Config.DataType)), cfgTrigger.Units.NameShort, cfgLimit.Type.Name, cfgLimit.Value, cfgTrigger.Units.NameShort);
                        if (objCurrentStatus.AlarmDelayEnabled)
                        {
                            // In this case, we are going to a alarm state and we need to adjust what we are
                            // displaying based on the delay parameters
                            sMessage += " " + Core.Eval.IIf(doUpdate, string.Empty, Strings.AlarmDelayed);
                            sMessage += " " + String.Format(Strings.AlarmDelaySettings, objCurrentStatus.StatusesInAlarm, objCurrentStatus.AlarmDelayYSamples, objCurrentStatus.AlarmDelayXStatusFlags, objCurrentStatus.AlarmDelayYSamples);
                        }
                    }
                }
            }

            // Fault changes are handled separately, so a single row can report both an alarm
            // change and a fault change.
            if (objCurrentStatus.AlarmStatus.InFault() != objCurrentStatus.LastAlarmStatus.InFault())
            {
                // Fault status has changed...
                if (objCurrentStatus.AlarmStatus.NotEquals(AlarmStatuses.Unknown))
                {
                    if (objCurrentStatus.AlarmStatus.InFault())
                    {
                        // sSql is reused to hold the fault text before it is appended.
                        sSql = Strings.AlarmLogInstrumentInFault;
                    }
                    else
                    {
                        sSql = Strings.AlarmLogInstrumentNotInFault;
                    }

                    // A space separates the fault text from any alarm text already in the message.
                    if (sMessage.Length > 0)
                    {
                        sMessage += " ";
                    }
                    sMessage += sSql;
                }
            }

            // The row uses the status time as its timestamp and stores the current and previous
            // status as integers.
            sSql = "INSERT INTO alarm_log (date_time, alarm_status, alarm_status_last, data_set_id, message)" +
                  " VALUES (" + DB.Main.Convert.DateTimeToSql(objCurrentStatus.LastUpdated) +
                         ", " + objCurrentStatus.AlarmStatus.ToInteger().ToString() +
                         ", " + objCurrentStatus.LastAlarmStatus.ToInteger().ToString() +
                         ", " + objCurrentStatus.DataSetID.ToString() +
                         ", " + DB.Main.Convert.StringToSql(sMessage) + ")";

            // If the insert does not report exactly one row, nothing else happens: no
            // notification, no unacked entry and no event.
            if (DB.Main.SqlExecute(sSql) != 1)
            {
                return;
            }

            // Now get the entry id...
            sSql = "SELECT id FROM alarm_log WHERE date_time = " + DB.Main.Convert.DateTimeToSql(objCurrentStatus.LastUpdated) + " AND data_set_id = " + objCurrentStatus.DataSetID.ToString();
            // The new id is found again by timestamp and data set id; if no row comes back,
            // objEntry stays null and the steps that need it are skipped.
            reader = DB.Main.SqlSelect(sSql);
            if (reader != null)
            {
                if (reader.Read())
                {
                    objEntry = new AlarmLogEntry(reader.GetInt32(0), objCurrentStatus.LastUpdated, objCurrentStatus.AlarmStatus, objCurrentStatus.LastAlarmStatus, objCurrentStatus.DataSetID, sMessage);
                }
                reader.Close();
                reader.Dispose();
            }

            // Notifications need a message and a found entry.
            if (!String.IsNullOrEmpty(sMessage) && objEntry != null)
            {
                objCurrentData = DataSetServices.CurrentData[objCurrentStatus.DataSetID];

                // Setting data sets are never notified, and the sets that IsVirtual picks out are
                // notified only when a warning or alarm starts, ends or changes class.
                if (!IsSettingDataSet(objCurrentData.Config.DataType.TypeString) && (!IsVirtual(objCurrentData.Config.DataType) || AnyAlarmTrigered(objCurrentStatus)))
                {
                    // The notification text is prefixed with the data type name and location; the
                    // stored alarm_log message stays without this prefix.
                    var dataSetName = objCurrentData.Config.DataType.FullName + " at " + Extensions.ConfigDataSetExtensions.LocationName(objCurrentData.Config);

                    var alarmLogEntry = new AlarmLogEntry(objEntry.ID, objCurrentStatus.LastUpdated, objCurrentStatus.AlarmStatus, objCurrentStatus.LastAlarmStatus, objCurrentStatus.DataSetID, dataSetName + ": " + sMessage);

                    // The cached notification configuration is loaded again when it is missing or
                    // when NotificationServices reports new changes; the changes flag is then
                    // reset and the earlier value is passed on to SendNotification.
                    var isConfigChanged = Services.NotificationServices.NewChanges;
                    if (notificationConfig == null || isConfigChanged)
                    {
                        notificationConfig = Services.NotificationServices.GetConfiguration();
                        Services.NotificationServices.ResetNewChangesFlag();
                    }

                    var userList = Database.UserServices.Items;

                    NotificationService.SendNotification(notificationConfig, userList, alarmLogEntry, isConfigChanged);
                }
            }

            // Unacked entries are made only for normal, non-delayed updates while the
            // alarm_ack_alerts_enable property is true, which is its default.
            if (doUpdate && objEntry != null && PropertyManager.Get("alarm_ack_alerts_enable", true))
            {
                // Add new entry to unacknowledged alarms collection...
                if (objEntry.AlarmStatus.Equals(AlarmStatuses.Alarm) || objEntry.AlarmStatus.Equals(AlarmStatuses.FaultAlarm))
                {
                    // Only Alarm and FaultAlarm entries are kept, and an id that is already in the
                    // list is not added twice.
                    if (UnackedAlarmLogEntries.Contains(objEntry.ID) == false)
                    {
                        // Adding fires the AddedItem handler, which inserts the alarm_log_unacked
                        // row and raises AddedUnackedAlarmLogEntry.
                        UnackedAlarmLogEntries.Add(objEntry);

                        objCurrentStateStatus = StatusServices.SystemStatus.AllStates[StateTypes.UnackedAlarmsExist];
                        if (objCurrentStateStatus != null)
                        {
                            objCurrentStateStatus.Update(true);
                        }
                    }
                }
            }

            // The event is raised for every row inserted above, whether or not a notification or
            // unacked entry followed.
            if (AddedAlarmLogEntryEvent != null)
            {
                AddedAlarmLogEntryEvent.Invoke(null, new EventArgsAlarmLogEntry(objEntry));
            }
        }

        /// <summary>
        /// True for the four data type kinds tested here; AddAlarmLogEntry notifies for these sets
        /// only on warning or alarm transitions.
        /// </summary>
        private static bool IsVirtual(DataType dataType)
        {
            return dataType.IsNormalizedParticleCount() || dataType.IsDifferentialParticleCount() || dataType.IsIAQMassConcentration() || dataType.IsSummationParticleCount();
        }

        /// <summary>
        /// True when the current or last status is a warning or alarm (fault variants included) and
        /// the change is not within the same class; for example Warning to Alarm and Alarm to
        /// Normal are true, while Alarm to FaultAlarm is false.
        /// </summary>
        private static bool AnyAlarmTrigered(CurrentStatusDataSet statusDataSet)
        {
            return (InAlarmWarning(statusDataSet.AlarmStatus) || InAlarmWarning(statusDataSet.LastAlarmStatus)) && AlarmWarningChange(statusDataSet);
        }

        /// <summary>
        /// Counts Warning, Alarm and their fault variants as being in alarm or warning; any other
        /// status, Normal for example, is not.
        /// </summary>
        private static bool InAlarmWarning(AlarmStatus alarmStatus)
        {
            switch (alarmStatus.ID)
            {
                case AlarmStatusID.Warning:
                case AlarmStatusID.Alarm:
                case AlarmStatusID.FaultWarning:
                case AlarmStatusID.FaultAlarm:
                    return true;
            }

            return false;
        }

        /// <summary>
        /// Returns false only when both statuses are in the alarm class or both are in the warning
        /// class; every other pair, including a current status that is neither, returns true.
        /// </summary>
        private static bool AlarmWarningChange(CurrentStatusDataSet statusDataSet)
        {
            switch (statusDataSet.AlarmStatus.ID)
            {
                case AlarmStatusID.Alarm:
                case AlarmStatusID.FaultAlarm:
                    switch (statusDataSet.LastAlarmStatus.ID)
                    {
                        case AlarmStatusID.Alarm:
                        case AlarmStatusID.FaultAlarm:
                            return false;
                    }
                    return true;
                case AlarmStatusID.Warning:
                case AlarmStatusID.FaultWarning:
                    switch (statusDataSet.LastAlarmStatus.ID)
                    {
                        case AlarmStatusID.Warning:
                        case AlarmStatusID.FaultWarning:
                            return false;
                    }
                    return true;
            }
            return true;
        }

        /// <summary>
        /// Compares the upper-cased data type name, so all case variants of the three codes match.
        /// </summary>
        private static bool IsSettingDataSet(string shortName)
        {
            var ushortName = shortName.ToUpperInvariant();
            if (ushortName == "STIM" || ushortName == "CALR" || ushortName == "SVOL")
            {
                return true;
            }

            return false;
        }

        /// <summary>
        /// An acknowledgement written elsewhere removes the entry from the unacked list; a null
        /// argument or null acknowledgement is ignored.
        /// </summary>
        private static void AlarmAckWriter_AckedAlarmLogEntry(object sender, EventArgsAlarmAck e)
        {
            if (e == null)
            {
                return;
            }

            if (e.Acknowledgement == null)
            {
                return;
            }

            // Removal fires the RemovedItem handler, which deletes the alarm_log_unacked row and
            // clears the unacked state once the list is empty.
            UnackedAlarmLogEntries.RemoveByEntryID(e.Acknowledgement.AlarmLogEntryID);

            if (AckedAlarmLogEntryEvent != null)
            {
                AckedAlarmLogEntryEvent.Invoke(null, e);
            }
        }

        /// <summary>
        /// Adds a status entry for a new data set, then checks which alarm groups should now own
        /// it; arguments without current data or configuration are ignored.
        /// </summary>
        private static void DataSetServices_AddedDataSet(object sender, EventArgsCurrentData e)
        {
            if (e == null)
            {
                return;
            }

            if (e.CurrentData == null)
            {
                return;
            }

            if (e.CurrentData.Config == null)
            {
                return;
            }

            // NOTE: The code in the lock is here in case of a race condition when initalizing
            //       the CurrentStatusDataSetCollection...  it can happen potentially in a SpectraWare 
            //       UM for LMS unit where the can load throw the DataSetReader...
            lock (dataSetsLock)
            {
                DataSetStatuses.Add(new CurrentStatusDataSet(e.CurrentData.Config.DataSetID));
            }

            // Reuses the collection type handler to flag alarm groups whose membership changes
            // because of the new set.
            DataSetServices_ChangedCurrentDataCollectionType(null, e);
        }

        /// <summary>
        /// Flags each alarm group whose ownership of this data set no longer matches
        /// DoesAlarmTriggerApply; the owned lists themselves are rebuilt later, on the next timer
        /// run.
        /// </summary>
        private static void DataSetServices_ChangedCurrentDataCollectionType(object sender, EventArgsCurrentData e)
        {
            ConfigAlarmTrigger cfgAlarmTrigger = null;
            CurrentAlarmGroupStatus objAlarmGroupStatus = null;
            bool bNeedsUpdate = false;

            if (e == null)
            {
                return;
            }

            if (e.CurrentData == null)
            {
                return;
            }

            // We need to check all alarm groups here to see if the data set
            // in question should be a part of the group...
            foreach (CurrentAlarmGroupStatus s in StatusServices.AlarmGroupStatuses)
            {
                objAlarmGroupStatus = s;
                cfgAlarmTrigger = AlarmTriggers[objAlarmGroupStatus.AlarmGroupID];
                if (cfgAlarmTrigger != null)
                {
                    bool appliesTo = DoesAlarmTriggerApply(cfgAlarmTrigger, e.CurrentData.Config);
                    // Despite its name, bNeedsUpdate holds whether the group already owns the set.
                    bNeedsUpdate = objAlarmGroupStatus.OwnedDataSets.Contains(e.CurrentData);

                    // The exclusive or is true only on a mismatch: applies but not owned, or owned
                    // but no longer applying. Applies and owned, or neither, leaves the group
                    // alone.
                    if (appliesTo ^ bNeedsUpdate)
                    {
                        objAlarmGroupStatus.NeedToUpdateOwnedDataSets = true;
                        objAlarmGroupStatus.NeedToUpdateStatus = true;
                    }
                }
            }
        }

        /// <summary>
        /// Reacts after a data set finished a data update: a stop in collection marks the set
        /// Unknown and logs it once, new continuous data is evaluated for this set, and a unit
        /// change without new data causes every set to be evaluated again.
        /// </summary>
        private static void DataSetServices_EndingCurrentDataUpdate(object sender, EventArgsCurrentData e)
        {
            CurrentStatusDataSet objCurrentStatus = null;

            if (e == null)
            {
                return;
            }

            if (e.CurrentData == null)
            {
                return;
            }

            // Alarm evaluation only runs when the AlarmTriggers licence option is present.
            if (LicenseMonitor.StartupLicense.IsOptionLicensed(LmsLicenseOptions.AlarmTriggers) == false)
            {
                return;
            }

            if (e.CurrentData.HasDataCollectionStatusChanged() && e.CurrentData.DataCollectionState == DataCollectionState.Stopped)
            {
                objCurrentStatus = DataSetStatuses[e.CurrentData.Config.DataSetID];
                if (objCurrentStatus != null)
                {
                    // Update data collection status to unknown...
                    if (objCurrentStatus.AlarmStatus.NotEquals(AlarmStatuses.Unknown))
                    {
                        // The Unknown check above means a stopped set is logged once; the log
                        // entry is written without a limit.
                        objCurrentStatus.Update(AlarmStatuses.Unknown, null, e.CurrentData.LastUpdated);
                        AddAlarmLogEntry(objCurrentStatus, null);
                    }
                }
            }
            else if (e.CurrentData.DataCollectionType.Equals(DataCollectionTypes.Continuous))
            {
                if (e.CurrentData.HasNewDataBeenReceived())
                {
                    // Only this data set is evaluated against the triggers.
                    UpdateAlarmStatusFor(e.CurrentData);
                }
                else if (e.CurrentData.HaveUnitsChanged())
                {
                    // Changed units can change which triggers apply and how readings convert, so
                    // every set is evaluated again.
                    UpdateCurrentStatusOnAlarmTriggerChange();
                }
            }
        }

        /// <summary>
        /// Deletes the data source rows of removed items by their ids; returns false only for a
        /// null collection.
        /// </summary>
        private static bool DeleteAlarmTriggerDataSources(ICollection colRemovedDataSources)
        {
            ConfigAlarmTriggerSource cfgSource = null;
            string sSql = string.Empty;

            if (colRemovedDataSources == null)
            {
                return false;
            }

            foreach (object colItem in colRemovedDataSources)
            {
                cfgSource = (ConfigAlarmTriggerSource)colItem;
                if (cfgSource != null)
                {
                    sSql = "DELETE FROM alarm_trigger_data_source WHERE id = " + cfgSource.ID.ToString();
                    DB.Main.SqlExecute(sSql);
                }
            }

            return true;
        }

        /// <summary>
        /// Replaces the trigger's locations, data types and aggregate types with the rows stored
        /// for its id; returns false for a null trigger or a failed query.
        /// </summary>
        private static bool LoadAlarmTriggerDataSources(ConfigAlarmTrigger cfgTrigger)
        {
            ConfigAlarmTriggerSourceLocation cfgSourceLoc = null;
            ConfigAlarmTriggerSourceDataType cfgSourceData = null;
            ConfigAlarmTriggerSourceAggregateType cfgSourceAggr = null;
            IDataReader reader = null;
            string sSql = string.Empty;

            if (cfgTrigger == null)
            {
                return false;
            }

            // The lists are cleared first so loading again does not duplicate sources.
            if (cfgTrigger.Locations != null)
            {
                cfgTrigger.Locations.Clear();
            }

            if (cfgTrigger.DataTypes != null)
            {
                cfgTrigger.DataTypes.Clear();
            }

            if (cfgTrigger.AggregateTypes != null)
            {
                cfgTrigger.AggregateTypes.Clear();
            }

            // source_type names the kind of source and param1 holds its value; param2 is read by
            // none of the three kinds.
            sSql = "SELECT id, source_type, param1, param2 FROM alarm_trigger_data_source" +
             " WHERE alarm_trigger_id = " + cfgTrigger.AlarmTriggerID.ToString();

            reader = DB.Main.SqlSelect(sSql);
            if (reader == null)
                return false;

            while (reader.Read())
            {
                // Each row is handled inside its own try, so a bad row is logged and skipped and
                // loading continues with the next one.
                try
                {
                    sSql = reader.GetString(1);
                    if (sSql.Equals("Location"))
                    {
                        cfgSourceLoc = new ConfigAlarmTriggerSourceLocation();
                        cfgSourceLoc.ID = reader.GetInt32(0);
                        // A location id that is not an integer throws here and the row is skipped.
                        cfgSourceLoc.LocationID = int.Parse(reader.GetString(2));

                        cfgTrigger.Locations.Add(cfgSourceLoc);
                        cfgSourceLoc.IsNew = false;
                        cfgSourceLoc.WasModified = false;
                    }
                    else if (sSql.Equals("DataType"))
                    {
                        cfgSourceData = new ConfigAlarmTriggerSourceDataType();
                        cfgSourceData.ID = reader.GetInt32(0);
                        cfgSourceData.DataType = new DataType(reader.GetString(2));

                        cfgTrigger.DataTypes.Add(cfgSourceData);
                        cfgSourceData.IsNew = false;
                        cfgSourceData.WasModified = false;
                    }
                    else if (sSql.Equals("AggregateType"))
                    {
                        cfgSourceAggr = new ConfigAlarmTriggerSourceAggregateType();
                        cfgSourceAggr.ID = reader.GetInt32(0);
                        cfgSourceAggr.AggregateType = new AggregateFunctionType(reader.GetString(2));

                        cfgTrigger.AggregateTypes.Add(cfgSourceAggr);
                        cfgSourceAggr.IsNew = false;
                        cfgSourceAggr.WasModified = false;
                    }
                    else
                    {
                        // An unknown source type throws into the catch below, where it is logged.
                        throw new NotSupportedException("Alarm Trigger data source type '" + sSql + "' is not supported.");
                    }
                }
                catch (Exception exc)
                {
                    DiagnosticServices.Log(exc);
                }
            }

            reader.Close();
            reader.Dispose();
            return true;
        }

        /// <summary>
        /// Creates the acknowledgement table if it is missing and loads the predefined messages;
        /// handlers are attached only after loading, so loaded messages are not inserted again.
        /// </summary>
        private static bool LoadPredefinedAckMessages()
        {
            IDataReader reader = null;
            ConfigAlarmAckPredefinedCollection colPredefinedMessages = new ConfigAlarmAckPredefinedCollection();
            ConfigAlarmAckPredefined cfgMessage = null;
            string sSql = string.Empty;

            // Until the swap below, an empty collection with handlers is the live one.
            s_colPredefinedAlarmAcks = new ConfigAlarmAckPredefinedCollection();
            s_colPredefinedAlarmAcks.AddingItem += s_colPredefinedAlarmAcks_AddingItem;
            s_colPredefinedAlarmAcks.AddedItem += s_colPredefinedAlarmAcks_AddedItem;
            s_colPredefinedAlarmAcks.RemovedItem += s_colPredefinedAlarmAcks_RemovedItem;

            // The table is created on first use with a string id as primary key.
            if (!DB.Main.HasTable("alarm_log_ack_predefined"))
            {
                DB.Main.SqlExecute("CREATE TABLE alarm_log_ack_predefined (id VARCHAR(64) NOT NULL, message VARCHAR(255) NOT NULL, CONSTRAINT PrimaryKey PRIMARY KEY (id))");
            }

            if (colPredefinedMessages == null)
            {
                return false;
            }

            sSql = "SELECT id, message FROM alarm_log_ack_predefined";
            reader = DB.Main.SqlSelect(sSql);
            if (reader != null)
            {
                while (reader.Read())
                {
                    cfgMessage = new ConfigAlarmAckPredefined();
                    if (cfgMessage != null)
                    {
                        // The stored id must parse as a Guid.
                        cfgMessage.ID = new Guid(reader.GetString(0));
                        cfgMessage.Message = reader.GetString(1);

                        colPredefinedMessages.Add(cfgMessage);
                        cfgMessage.IsNew = false;
                        cfgMessage.WasModified = false;
                    }
                }

                reader.Close();
                reader.Dispose();
            }

            // The loaded collection becomes live and gets the insert and delete handlers.
            s_colPredefinedAlarmAcks = colPredefinedMessages;
            s_colPredefinedAlarmAcks.AddingItem += s_colPredefinedAlarmAcks_AddingItem;
            s_colPredefinedAlarmAcks.AddedItem += s_colPredefinedAlarmAcks_AddedItem;
            s_colPredefinedAlarmAcks.RemovedItem += s_colPredefinedAlarmAcks_RemovedItem;

            return true;
        }

        /// <summary>
        /// Loads the unacked entries listed in alarm_log_unacked and sets the unacked alarms state
        /// from their count; while alarm_ack_alerts_enable is false the list is left empty.
        /// </summary>
        private static bool LoadUnackedAlarmLogEntries()
        {
            IDataReader readerIDs = null;
            IDataReader readerEntries = null;
            CurrentStateStatus objCurrentStateStatus = null;
            AlarmLogEntryCollection colAlarmEntriesUnacked = new AlarmLogEntryCollection();
            string sSql = string.Empty;

            // An empty live collection with handlers is in place before loading, so the count
            // check below works either way.
            s_colUnackedAlarmLogEntries = new AlarmLogEntryCollection();
            s_colUnackedAlarmLogEntries.AddedItem += s_colUnackedAlarmLogEntries_AddedItem;
            s_colUnackedAlarmLogEntries.RemovedItem += s_colUnackedAlarmLogEntries_RemovedItem;
            s_colUnackedAlarmLogEntries.ClearingItems += s_colUnackedAlarmLogEntries_ClearingItems;

            if (colAlarmEntriesUnacked == null)
            {
                return false;
            }

            if (PropertyManager.Get("alarm_ack_alerts_enable", true))
            {
                sSql = "SELECT alarm_log_id" +
                     " FROM alarm_log_unacked";

                readerIDs = DB.Main.SqlSelect(sSql);
                if (readerIDs != null)
                {
                    // Each listed id is read from alarm_log with a separate query.
                    while (readerIDs.Read())
                    {
                        sSql = "SELECT id, date_time, alarm_status, alarm_status_last, data_set_id, message FROM alarm_log WHERE id = " + readerIDs.GetInt32(0).ToString();
                        readerEntries = DB.Main.SqlSelect(sSql);
                        if (readerEntries != null)
                        {
                            // Ids whose alarm_log row no longer exists are skipped.
                            if (readerEntries.Read())
                            {
                                colAlarmEntriesUnacked.Add(new AlarmLogEntry(readerEntries.GetInt32(0), readerEntries.GetDateTime(1), new AlarmStatus(readerEntries.GetInt32(2)), new AlarmStatus(readerEntries.GetInt32(3)), readerEntries.GetInt32(4), readerEntries.GetString(5)));
                            }

                            readerEntries.Close();
                            readerEntries.Dispose();
                        }
                    }

                    readerIDs.Close();
                    readerIDs.Dispose();
                }

                // The loaded list is swapped in before its handlers are attached, so loading does
                // not insert rows into alarm_log_unacked again.
                s_colUnackedAlarmLogEntries = colAlarmEntriesUnacked;
                s_colUnackedAlarmLogEntries.AddedItem += s_colUnackedAlarmLogEntries_AddedItem;
                s_colUnackedAlarmLogEntries.RemovedItem += s_colUnackedAlarmLogEntries_RemovedItem;
                s_colUnackedAlarmLogEntries.ClearingItems += s_colUnackedAlarmLogEntries_ClearingItems;
            }
            // The state is set from the final count, for example false when the property is
            // disabled.
            objCurrentStateStatus = StatusServices.SystemStatus.AllStates[StateTypes.UnackedAlarmsExist];
            if (objCurrentStateStatus != null)
            {
                objCurrentStateStatus.Update(s_colUnackedAlarmLogEntries.Count > 0);
            }

            return true;
        }

        /// <summary>
        /// Clears the unacked list when alarm_ack_alerts_enable is switched off; other keys and
        /// switching it on have no effect here.
        /// </summary>
        private static void PropertyMngr_ModifiedProperty(object sender, Properties.EventArgsProperty e)
        {
            if (e == null)
            {
                return;
            }

            if (e.Key == null)
            {
                return;
            }

            if (e.Key.Equals("alarm_ack_alerts_enable") && !PropertyManager.Get(e.Key, true))
            {
                // This means they want to disable the alarm unacked alert...
                // Empty the unacked alarms collection here...
                UnackedAlarmLogEntries.Clear();
            }
        }

        /// <summary>
        /// Runs after a trigger was added to the live collection: it forwards the event and, for a
        /// group trigger, creates its group status and computes the data sets it owns.
        /// </summary>
        private static void s_colAlarmTriggers_AddedItem(object sender, EventArgsConfigAlarmTrigger e)
        {
            if (AddedAlarmTriggerEvent != null)
            {
                AddedAlarmTriggerEvent.Invoke(null, e);
            }

            if (e.AlarmTrigger.TriggerType.Equals(AlarmTriggerTypes.GroupStatus))
            {
                var objAlarmGroupStatus = new CurrentAlarmGroupStatus(new ConfigStatusAlarmGroup(e.AlarmTrigger.AlarmTriggerID));
                StatusServices.AlarmGroupStatuses.Add(objAlarmGroupStatus);

                UpdateAlarmGroupOwnedDataSets(e.AlarmTrigger);
            }
        }

        /// <summary>
        /// Inserts a trigger being added into alarm_trigger, reads back its new id and saves its
        /// data sources; any exception while building the statement is logged and nothing is
        /// written.
        /// </summary>
        private static void s_colAlarmTriggers_AddingItem(object sender, EventArgsConfigAlarmTrigger e)
        {
            ConfigAlarmTrigger cfgTrigger = null;
            IDataReader reader = null;
            string sSql = string.Empty;

            if (e == null)
            {
                return;
            }

            cfgTrigger = e.AlarmTrigger;
            if (cfgTrigger == null)
            {
                return;
            }

            try
            {
                sSql = "INSERT INTO alarm_trigger (name" +
                                                ", trigger_type" +
                                                ", enabled" +
                                                ", units" +
                                                ", alarm_high_enabled" +
                                                ", alarm_low_enabled" +
                                                ", warning_high_enabled" +
                                                ", warning_low_enabled" +
                                                ", alarm_high_value" +
                                                ", alarm_low_value" +
                                                ", warning_high_value" +
                                                ", warning_low_value" +
                                                ", alarm_delay_X_count" +
                                                ", alarm_delay_Y_totalcount" +
                                                ", alarm_delay_include_alarms" +
                                                ", alarm_delay_include_warnings" +
                                                ", alarm_delay_include_faults" +
                                                ") VALUES (" +
                         DB.Main.Convert.StringToSql(cfgTrigger.Name) +
                         ", " + DB.Main.Convert.StringToSql(cfgTrigger.TriggerType.TypeString) +
                         ", " + DB.Main.Convert.BoolToSql(cfgTrigger.Enabled) +
                         ", " + DB.Main.Convert.StringToSql(cfgTrigger.Units.TypeString) +
                         ", " + DB.Main.Convert.BoolToSql(cfgTrigger.Limits[AlarmLimitTypes.AlarmHigh].Enabled) +
                         ", " + DB.Main.Convert.BoolToSql(cfgTrigger.Limits[AlarmLimitTypes.AlarmLow].Enabled) +
                         ", " + DB.Main.Convert.BoolToSql(cfgTrigger.Limits[AlarmLimitTypes.WarningHigh].Enabled) +
                         ", " + DB.Main.Convert.BoolToSql(cfgTrigger.Limits[AlarmLimitTypes.WarningLow].Enabled) +
                         ", " + DB.Main.Convert.FloatToSql(cfgTrigger.Limits[AlarmLimitTypes.AlarmHigh].Value) +
                         ", " + DB.Main.Convert.FloatToSql((float)cfgTrigger.Limits[AlarmLimitTypes.AlarmLow].Value) +
                         ", " + DB.Main.Convert.FloatToSql((float)cfgTrigger.Limits[AlarmLimitTypes.WarningHigh].Value) +
                         ", " + DB.Main.Convert.FloatToSql((float)cfgTrigger.Limits[AlarmLimitTypes.WarningLow].Value) +
                         ", " + cfgTrigger.AlarmDelayCount.ToString() +
                         ", " + cfgTrigger.AlarmDelayTotalCount.ToString() +
                         ", " + DB.Main.Convert.BoolToSql(cfgTrigger.AlarmDelayIncludeAlarms) +
                         ", " + DB.Main.Convert.BoolToSql(cfgTrigger.AlarmDelayIncludeWarnings) +
                         ", " + DB.Main.Convert.BoolToSql(cfgTrigger.AlarmDelayIncludeFaults) +
                     ")";
            }
            catch (Exception exc)
            {
                DiagnosticServices.Log(exc);
                return;
            }

            if (DB.Main.SqlExecute(sSql) > 0)
            {
                // The new id is found by name, so trigger names must be unique for the right row
                // to be returned; IsAlarmTriggerNameUnique checks this.
                sSql = "SELECT id FROM alarm_trigger" +
                    " WHERE name = " + DB.Main.Convert.StringToSql(cfgTrigger.Name);

                reader = DB.Main.SqlSelect(sSql);
                if (reader != null)
                {
                    if (reader.Read())
                    {
                        cfgTrigger.AlarmTriggerID = reader.GetInt32(0);
                    }

                    reader.Close();
                    reader.Dispose();
                }

                // Data sources are saved after the id is known; if the insert fails, the trigger
                // keeps its previous id and flags.
                UpdateAlarmTriggerDataSources(cfgTrigger);
                cfgTrigger.IsNew = false;
                cfgTrigger.WasModified = false;
            }
        }

        /// <summary>
        /// Runs after a trigger was removed from the live collection: it drops its group status,
        /// deletes the trigger row and its data sources, and evaluates every set again.
        /// </summary>
        private static void s_colAlarmTriggers_RemovedItem(object sender, EventArgsConfigAlarmTrigger e)
        {
            ConfigAlarmTrigger cfgTrigger = null;
            string sSql = string.Empty;

            if (e == null)
            {
                return;
            }

            cfgTrigger = e.AlarmTrigger;
            if (cfgTrigger == null)
            {
                return;
            }

            if (cfgTrigger.TriggerType.Equals(AlarmTriggerTypes.GroupStatus))
            {
                StatusServices.AlarmGroupStatuses.RemoveByAlarmGroupID(cfgTrigger.AlarmTriggerID);
            }

            sSql = "DELETE FROM alarm_trigger WHERE id = " + cfgTrigger.AlarmTriggerID.ToString();
            DB.Main.SqlExecute(sSql);

            sSql = "DELETE FROM alarm_trigger_data_source WHERE alarm_trigger_id = " + cfgTrigger.AlarmTriggerID.ToString();
            DB.Main.SqlExecute(sSql);

            // Sets that were in alarm because of the removed trigger get their status recalculated
            // without it.
            UpdateCurrentStatusOnAlarmTriggerChange();
            if (RemovedAlarmTriggerEvent != null)
            {
                RemovedAlarmTriggerEvent.Invoke(null, e);
            }
        }

        /// <summary>
        /// Forwards per-set status updates and marks that the system status needs an update.
        /// </summary>
        private static void s_colCurrentStatusDataSets_UpdatedAlarmStatus(object sender, EventArgsCurrentStatusDataSet e)
        {
            if (UpdatedAlarmStatusDataSetEvent != null)
            {
                UpdatedAlarmStatusDataSetEvent.Invoke(null, e);
            }

            s_bUpdateSystemStatus = true;
        }

        /// <summary>
        /// Forwards additions to the predefined acknowledgement collection.
        /// </summary>
        private static void s_colPredefinedAlarmAcks_AddedItem(object sender, EventArgsConfigAlarmAckPredefined e)
        {
            if (AddedPredefinedAlarmAckEvent != null)
            {
                AddedPredefinedAlarmAckEvent.Invoke(null, e);
            }
        }

        /// <summary>
        /// Inserts a predefined acknowledgement being added; flags are cleared only when the insert
        /// reports a row.
        /// </summary>
        private static void s_colPredefinedAlarmAcks_AddingItem(object sender, EventArgsConfigAlarmAckPredefined e)
        {
            ConfigAlarmAckPredefined cfgAlarmAck = null;
            string sSql = string.Empty;

            if (e == null)
            {
                return;
            }

            cfgAlarmAck = e.Acknowledgement;
            if (cfgAlarmAck == null)
            {
                return;
            }

            try
            {
                sSql = "INSERT INTO alarm_log_ack_predefined (id, message)" +
                    " VALUES (" + DB.Main.Convert.StringToSql(cfgAlarmAck.ID.ToString()) +
                         ", " + DB.Main.Convert.StringToSql(cfgAlarmAck.Message) +
                         ")";
            }
            catch (Exception exc)
            {
                DiagnosticServices.Log(exc);
                return;
            }

            if (DB.Main.SqlExecute(sSql) > 0)
            {
                cfgAlarmAck.IsNew = false;
                cfgAlarmAck.WasModified = false;
            }
        }

        /// <summary>
        /// Deletes the row of a removed predefined acknowledgement; the event is raised only when a
        /// row was deleted.
        /// </summary>
        private static void s_colPredefinedAlarmAcks_RemovedItem(object sender, EventArgsConfigAlarmAckPredefined e)
        {
            string sSql = string.Empty;

            if (e == null)
            {
                return;
            }

            if (e.Acknowledgement == null)
            {
                return;
            }

            sSql = "DELETE FROM alarm_log_ack_predefined WHERE id = " + DB.Main.Convert.StringToSql(e.Acknowledgement.ID.ToString());
            if (DB.Main.SqlExecute(sSql) > 0)
            {
                if (RemovedPredefinedAlarmAckEvent != null)
                {
                    RemovedPredefinedAlarmAckEvent.Invoke(null, e);
                }
            }
        }

        /// <summary>
        /// Inserts the alarm_log_unacked row for an entry added to the unacked list, then raises
        /// AddedUnackedAlarmLogEntry.
        /// </summary>
        private static void s_colUnackedAlarmLogEntries_AddedItem(object sender, EventArgsAlarmLogEntry e)
        {
            string sSql = string.Empty;

            if (e == null)
            {
                return;
            }

            if (e.AlarmLogEntry == null)
            {
                return;
            }

            sSql = "INSERT INTO alarm_log_unacked (alarm_log_id)" +
                   " VALUES (" + e.AlarmLogEntry.ID.ToString() + ")";

            DB.Main.SqlExecute(sSql);

            if (AddedUnackedAlarmLogEntryEvent != null)
            {
                AddedUnackedAlarmLogEntryEvent.Invoke(null, e);
            }
        }

        /// <summary>
        /// Runs when the unacked list is cleared: each entry is passed to the RemovedItem handler
        /// so its row is deleted and its event raised, then the unacked state is set to false.
        /// </summary>
        private static void s_colUnackedAlarmLogEntries_ClearingItems(object sender, EventArgs e)
        {
            CurrentStateStatus objCurrentStateStatus = null;
            AlarmLogEntry objEntry = null;

            if (sender == null)
            {
                return;
            }

            if ((sender as AlarmLogEntryCollection) == null)
            {
                return;
            }

            // The sender is the collection being cleared, and its entries are walked here.
            foreach (AlarmLogEntry alarmLog in (AlarmLogEntryCollection)sender)
            {
                objEntry = alarmLog;
                if (objEntry != null)
                {
                    s_colUnackedAlarmLogEntries_RemovedItem(sender, new EventArgsAlarmLogEntry(objEntry));
                }
            }

            // Set explicitly, because the per-item handler only clears the state once the list
            // count is already zero.
            objCurrentStateStatus = StatusServices.SystemStatus.AllStates[StateTypes.UnackedAlarmsExist];
            if (objCurrentStateStatus != null)
            {
                objCurrentStateStatus.Update(false);
            }
        }

        /// <summary>
        /// Deletes the alarm_log_unacked row of a removed entry, raises the event and clears the
        /// unacked alarms state when the list is empty.
        /// </summary>
        private static void s_colUnackedAlarmLogEntries_RemovedItem(object sender, EventArgsAlarmLogEntry e)
        {
            CurrentStateStatus objCurrentStateStatus = null;
            string sSql = string.Empty;

            if (e == null)
            {
                return;
            }

            if (e.AlarmLogEntry == null)
            {
                return;
            }

            sSql = "DELETE FROM alarm_log_unacked WHERE alarm_log_id = " + e.AlarmLogEntry.ID.ToString();
            DB.Main.SqlExecute(sSql);

            if (RemovedUnackedAlarmLogEntryEvent != null)
            {
                RemovedUnackedAlarmLogEntryEvent.Invoke(null, e);
            }

            if (UnackedAlarmLogEntries.Count <= 0)
            {
                objCurrentStateStatus = StatusServices.SystemStatus.AllStates[StateTypes.UnackedAlarmsExist];
                if (objCurrentStateStatus != null)
                {
                    objCurrentStateStatus.Update(false);
                }
            }
        }

        /// <summary>
        /// Periodic pass: recomputes the system alarm status, then for each group rebuilds its
        /// owned sets if flagged, otherwise refreshes its status if flagged.
        /// </summary>
        private static void s_timUpdate_Elapsed(object sender, ElapsedEventArgs e)
        {
            CurrentAlarmGroupStatus objAlarmGroupStatus = null;

            UpdateSystemAlarmStatus();

            // Now update the alarm group statuses...
            foreach (CurrentAlarmGroupStatus objItem in StatusServices.AlarmGroupStatuses)
            {
                objAlarmGroupStatus = objItem;
                // Rebuilding the owned sets also updates the group status, so the status-only
                // branch is skipped in that case.
                if (objAlarmGroupStatus.NeedToUpdateOwnedDataSets)
                {
                    UpdateAlarmGroupOwnedDataSets(objAlarmGroupStatus.AlarmGroupID);
                }
                else if (objAlarmGroupStatus.NeedToUpdateStatus)
                {
                    objAlarmGroupStatus.Update();
                }
            }
        }

        /// <summary>
        /// Inserts new source items and updates changed ones, then marks every item as saved;
        /// returns false only for a null collection.
        /// </summary>
        private static bool SaveAlarmTriggerDataSources(ICollection colDataSources)
        {
            ConfigAlarmTriggerSource cfgAlarmItem = null;
            IDataReader reader = null;
            string sSql = string.Empty;

            if (colDataSources == null)
            {
                return false;
            }

            foreach (object colItem in colDataSources)
            {
                cfgAlarmItem = (ConfigAlarmTriggerSource)colItem;
                if (cfgAlarmItem != null)
                {
                    if (cfgAlarmItem.IsNew)
                    {
                        sSql = "INSERT INTO alarm_trigger_data_source (alarm_trigger_id, source_type, param1, param2)" +
                                " VALUES (" + cfgAlarmItem.AlarmTriggerID.ToString() +
                                     ", " + DB.Main.Convert.StringToSql(cfgAlarmItem.DataSourceType) +
                                     ", " + DB.Main.Convert.StringToSql(cfgAlarmItem.GetParam1()) +
                                     ", " + DB.Main.Convert.StringToSql(cfgAlarmItem.GetParam2()) +
                                     ")";

                        DB.Main.SqlExecute(sSql);
                        // The new row id is found by trigger id, source type and param1, so two
                        // sources with equal values would return the same id.
                        sSql = "SELECT id FROM alarm_trigger_data_source" +
                        " WHERE alarm_trigger_id = " + cfgAlarmItem.AlarmTriggerID.ToString() +
                        " AND source_type = " + DB.Main.Convert.StringToSql(cfgAlarmItem.DataSourceType) +
                        " AND param1 = " + DB.Main.Convert.StringToSql(cfgAlarmItem.GetParam1());

                        reader = DB.Main.SqlSelect(sSql);
                        if (reader != null)
                        {
                            if (reader.Read())
                            {
                                cfgAlarmItem.ID = reader.GetInt32(0);
                            }

                            reader.Close();
                            reader.Dispose();
                        }
                    }
                    else if (cfgAlarmItem.WasModified)
                    {
                        // Only the parameters are updated; the trigger id and source type of a
                        // saved row stay as they are.
                        sSql = "UPDATE alarm_trigger_data_source" +
                              " SET param1 = " + DB.Main.Convert.StringToSql(cfgAlarmItem.GetParam1()) +
                                ", param2 = " + DB.Main.Convert.StringToSql(cfgAlarmItem.GetParam2()) +
                             " WHERE id = " + cfgAlarmItem.ID.ToString();

                        DB.Main.SqlExecute(sSql);
                    }

                    // Flags are cleared for every item, including items that needed no write.
                    cfgAlarmItem.IsNew = false;
                    cfgAlarmItem.WasModified = false;
                }
            }

            return true;
        }

        /// <summary>
        /// Looks up the trigger by group id; an unknown id ends in the null check of the overload.
        /// </summary>
        private static void UpdateAlarmGroupOwnedDataSets(int iAlarmGroupID)
        {
            UpdateAlarmGroupOwnedDataSets(AlarmTriggers[iAlarmGroupID]);
        }

        /// <summary>
        /// Collects the current data of every set the group trigger applies to and hands the list
        /// to the group status; returns early when the trigger or its group status is missing.
        /// </summary>
        private static void UpdateAlarmGroupOwnedDataSets(ConfigAlarmTrigger cfgTrigger)
        {
            CurrentDataCollection colCurrentData = new CurrentDataCollection();
            CurrentAlarmGroupStatus objAlarmGroupStatus = null;
            CurrentStatusDataSet objStatusSet = null;
            CurrentData objCurrentData = null;

            if (cfgTrigger == null)
            {
                return;
            }

            objAlarmGroupStatus = StatusServices.AlarmGroupStatuses.GetByAlarmGroupId(cfgTrigger.AlarmTriggerID);
            if (objAlarmGroupStatus == null)
            {
                return;
            }

            // The status collection is walked under the lock, since DataSetServices may add sets
            // concurrently.
            lock (dataSetsLock)
            {
                foreach (object item in DataSetStatuses)
                {
                    objStatusSet = (CurrentStatusDataSet)item;
                    if (DoesAlarmTriggerApply(cfgTrigger, objStatusSet.DataSetID))
                    {
                        objCurrentData = DataSetServices.CurrentData[objStatusSet.DataSetID];
                        colCurrentData.Add(objCurrentData);
                    }
                }
            }

            objAlarmGroupStatus.Update(colCurrentData);
        }

        /// <summary>
        /// Evaluates one data set's newest value against every applicable limit trigger, applies
        /// the fault flag and alarm delay, and logs a changed status. Sets without a data point,
        /// configuration or continuous collection are skipped.
        /// </summary>
        private static void UpdateAlarmStatusFor(CurrentData data)
        {
            ConfigAlarmTrigger cfgTrigger = null;
            ConfigAlarmTriggerLimit cfgLimitAlarmHigh = null;
            ConfigAlarmTriggerLimit cfgLimitAlarmLow = null;
            ConfigAlarmTriggerLimit cfgLimitTot = null;
            ConfigDataSet cfgDataSet = null;
            CurrentStatusDataSet objDataSetStatus = null;
            AlarmStatus alarmStatus = new AlarmStatus();
            double dblValue = 0;

            if (data == null)
            {
                return;
            }

            if (!data.HasDataPoint())
            {
                return;
            }

            if (data.DataCollectionType.NotEquals(DataCollectionTypes.Continuous))
            {
                return;
            }

            cfgDataSet = data.Config;
            if (cfgDataSet == null)
            {
                return;
            }

            // The status stays None when no limit trigger applies; the first applying trigger
            // raises it to Normal.
            alarmStatus = AlarmStatuses.None;
            cfgLimitTot = null;
            foreach (object colItem in AlarmTriggers)
            {
                cfgTrigger = (ConfigAlarmTrigger)colItem;
                if (cfgTrigger != null)
                {
                    if (cfgTrigger.TriggerType.Equals(AlarmTriggerTypes.GroupStatus) == false)
                    {
                        if (cfgTrigger.Limits != null)
                        {
                            if (DoesAlarmTriggerApply(cfgTrigger, cfgDataSet, data.Units))
                            {
                                if (alarmStatus.Equals(AlarmStatuses.None))
                                {
                                    // Start with normal
                                    alarmStatus = AlarmStatuses.Normal;
                                }

                                // The reading is converted to each trigger's units before
                                // comparing it against that trigger's limits.
                                dblValue = UnitServices.Convert(data.DataPoint.Value, data.Units, cfgTrigger.Units);

                                cfgLimitAlarmHigh = cfgTrigger.Limits[AlarmLimitTypes.AlarmHigh];
                                cfgLimitAlarmLow = cfgTrigger.Limits[AlarmLimitTypes.AlarmLow];

                                if (cfgLimitAlarmHigh != null && cfgLimitAlarmLow != null)
                                {
                                    // Comparisons are strict, so a value equal to a limit does not
                                    // trip it. The first alarm limit exceeded ends the search over
                                    // all triggers, and later triggers are not checked.
                                    if (cfgLimitAlarmHigh.Enabled && dblValue > cfgLimitAlarmHigh.Value)
                                    {
                                        cfgLimitTot = cfgLimitAlarmHigh;
                                        alarmStatus = cfgLimitTot.Type.AlarmStatus;
                                        break;
                                    }
                                    if (cfgLimitAlarmLow.Enabled && dblValue < cfgLimitAlarmLow.Value)
                                    {
                                        cfgLimitTot = cfgLimitAlarmLow;
                                        alarmStatus = cfgLimitTot.Type.AlarmStatus;
                                        break;
                                    }
                                }

                                // Warning limits are checked only while the running status ranks
                                // below Warning. For a value of 85, trigger A with alarm high 100
                                // and warning high 80 gives Warning; a later trigger B with alarm
                                // high 80 still trips Alarm and stops, but one with only warning
                                // high 70 is skipped and A's limit stays recorded.
                                if (alarmStatus.CompareTo(AlarmStatuses.Warning) < 0)
                                {
                                    cfgLimitAlarmHigh = cfgTrigger.Limits[AlarmLimitTypes.WarningHigh];
                                    cfgLimitAlarmLow = cfgTrigger.Limits[AlarmLimitTypes.WarningLow];

                                    if (cfgLimitAlarmHigh != null && cfgLimitAlarmLow != null)
                                    {
                                        if (cfgLimitAlarmHigh.Enabled && dblValue > cfgLimitAlarmHigh.Value)
                                        {
                                            cfgLimitTot = cfgLimitAlarmHigh;
                                            alarmStatus = cfgLimitTot.Type.AlarmStatus;
                                        }
                                        else if (cfgLimitAlarmLow.Enabled && dblValue < cfgLimitAlarmLow.Value)
                                        {
                                            cfgLimitTot = cfgLimitAlarmLow;
                                            alarmStatus = cfgLimitTot.Type.AlarmStatus;
                                        }
                                    }
                                }
                            }
                        }
                    }
                }
            }

            // Check to see if the current data has a bad data point status, if so,
            // we need to make sure that we prefix the alarm status so that a representational 
            // alarming is displayed properly...
            if (!data.DataPoint.Status.IsGood())
            {
                // A reading whose data point status is not good keeps its status id but is rebuilt
                // with the flag set, the same flag UpdateSystemAlarmStatus sets when a set is in
                // fault.
                alarmStatus = new AlarmStatus(alarmStatus.ID, true);
            }


            objDataSetStatus = DataSetStatuses[data.Config.DataSetID];
            if (objDataSetStatus != null)
            {
                bool alarmDelayInEffect = false;

                // The trigger that owns the tripped limit, or null when none tripped, is passed to
                // the delay check.
                if (cfgLimitTot == null)
                    cfgTrigger = null;
                else
                    cfgTrigger = AlarmTriggers[cfgLimitTot.AlarmTriggerID];

                // Perform alarm delay contition checks...
                alarmDelayInEffect = objDataSetStatus.CheckAlarmDelay(ref alarmStatus, cfgTrigger);

                // CheckAlarmDelay may change alarmStatus by reference; only a resulting change of
                // status is logged.
                if (objDataSetStatus.AlarmStatus.Equals(alarmStatus) == false)
                {
                    //
                    // Since the alarm status has changed, we may want to log or ignore the new
                    // alarm status...
                    //
                    bool bNoLogDelayed = true;
                    // While a delay is in effect a return to normal is logged as delayed; when no
                    // delay is in effect a warning or alarm is logged as delayed. Either case sets
                    // bNoLogDelayed to false.
                    if (objDataSetStatus.AlarmDelayEnabled)
                    {
                        if (alarmDelayInEffect)
                        {
                            // Checking to see if we are going normal during a delay...
                            if ((alarmStatus.ID == AlarmStatusID.Normal) || (alarmStatus.ID == AlarmStatusID.FaultNormal))
                            {
                                bNoLogDelayed = false;
                            }
                        }
                        else
                        {
                            // Checking to see if we are in a prior alarm state while delay is being skipped...
                            if ((alarmStatus.ID == AlarmStatusID.Warning) ||
                                (alarmStatus.ID == AlarmStatusID.Alarm) ||
                                (alarmStatus.ID == AlarmStatusID.FaultWarning) ||
                                (alarmStatus.ID == AlarmStatusID.FaultAlarm))
                            {
                                bNoLogDelayed = false;
                            }
                        }
                    }

                    // The previous state is saved so a delayed entry can be written without
                    // leaving the set in the new state.
                    AlarmStatus lastStatus = objDataSetStatus.LastAlarmStatus;
                    AlarmStatus status = objDataSetStatus.AlarmStatus;
                    ConfigAlarmTrigger trigger = objDataSetStatus.AlarmTrigger;

                    objDataSetStatus.Update(alarmStatus, cfgTrigger, data.DataPoint.TimeStamp);
                    // bNoLogDelayed becomes the doUpdate argument, so a delayed entry gets the
                    // delayed tag and no unacked entry.
                    AddAlarmLogEntry(objDataSetStatus, cfgLimitTot, bNoLogDelayed);

                    if (!bNoLogDelayed)
                    {
                        // For a delayed entry, the saved last and current states are applied again
                        // in that order, so the set ends in the state it was in before this
                        // sample.
                        objDataSetStatus.Update(lastStatus, trigger, data.DataPoint.TimeStamp);
                        objDataSetStatus.Update(status, trigger, data.DataPoint.TimeStamp);
                    }
                }
            }
        }

        /// <summary>
        /// Saves the trigger's source lists: rows of removed items are deleted first, then current
        /// items are inserted or updated; returns false for a null trigger.
        /// </summary>
        private static bool UpdateAlarmTriggerDataSources(ConfigAlarmTrigger cfgTrigger)
        {
            if (cfgTrigger == null)
            {
                return false;
            }

            DeleteAlarmTriggerDataSources(cfgTrigger.RemovedLocations);
            DeleteAlarmTriggerDataSources(cfgTrigger.RemovedDataTypes);
            DeleteAlarmTriggerDataSources(cfgTrigger.RemovedAggregateTypes);

            // Each removed list is cleared only when the matching current list exists.
            if (cfgTrigger.Locations != null)
                cfgTrigger.RemovedLocations.Clear();

            if (cfgTrigger.DataTypes != null)
                cfgTrigger.RemovedDataTypes.Clear();

            if (cfgTrigger.AggregateTypes != null)
                cfgTrigger.RemovedAggregateTypes.Clear();

            SaveAlarmTriggerDataSources(cfgTrigger.Locations);
            SaveAlarmTriggerDataSources(cfgTrigger.DataTypes);
            SaveAlarmTriggerDataSources(cfgTrigger.AggregateTypes);

            return true;
        }

        /// <summary>
        /// After a trigger was added, changed or removed, or a data set's units changed, every
        /// data set is evaluated again against the triggers as they are now, from its last data
        /// point. Like the evaluation of new data, this needs the AlarmTriggers licence option.
        /// </summary>
        private static void UpdateCurrentStatusOnAlarmTriggerChange()
        {
            // Collects current data for every set under the lock and evaluates them after the lock
            // is released.
            List<CurrentData> colData = new List<CurrentData>();

            if (LicenseMonitor.StartupLicense == null || LicenseMonitor.StartupLicense.IsOptionLicensed(LmsLicenseOptions.AlarmTriggers) == false)
            {
                return;
            }

            lock (dataSetsLock)
            {
                foreach (object item in DataSetStatuses)
                {
                    colData.Add(DataSetServices.CurrentData[((CurrentStatusDataSet)item).DataSetID]);
                }
            }

            // UpdateAlarmStatusFor passes over sets without a data point or not collecting
            // continuously.
            foreach (CurrentData data in colData)
            {
                UpdateAlarmStatusFor(data);
            }
        }

        /// <summary>
        /// Sets the system status to the worst alarm status among continuously collecting sets,
        /// with the fault flag added when any of them is in fault, and to the newest relevant
        /// status time.
        /// </summary>
        private static void UpdateSystemAlarmStatus()
        {
            CurrentData objCurrentData = null;
            CurrentStatusDataSet objStatusSet = null;
            // The running worst status starts at Unknown.
            AlarmStatus worstStatus = AlarmStatuses.Unknown;
            AlarmStatus status;
            DateTime mostCurrentAlarmTimestamp = DateTime.MinValue;
            bool bInFault = false;
            int iComparison = 0;

            lock (dataSetsLock)
            {
                foreach (object objItem in DataSetStatuses)
                {
                    objStatusSet = (CurrentStatusDataSet)objItem;
                    if (objStatusSet != null)
                    {
                        objCurrentData = DataSetServices.CurrentData[objStatusSet.DataSetID];
                        if (objCurrentData != null)
                        {
                            // Sets that are not collecting continuously do not count toward the
                            // system status.
                            if (objCurrentData.DataCollectionType.NotEquals(DataCollectionTypes.Continuous))
                            {
                                // we are only interested in data collection that is actually on
                                // on is continuous
                                continue;
                            }

                            // The fault flag is removed before ranking, so statuses are compared
                            // by their id alone.
                            status = new AlarmStatus(objStatusSet.AlarmStatus.ID, false);
                            iComparison = status.CompareTo(worstStatus, true);
                            if (iComparison >= 0)
                            {
                                if (iComparison > 0)
                                {
                                    worstStatus = status;
                                }

                                // The time is taken from sets that match or raise the running
                                // worst status when they are visited, so an earlier, milder set
                                // can still provide the newest time.
                                if (objStatusSet.LastUpdated.CompareTo(mostCurrentAlarmTimestamp) > 0)
                                {
                                    mostCurrentAlarmTimestamp = objStatusSet.LastUpdated;
                                }
                            }

                            // The first set found in fault also contributes its time.
                            if (objStatusSet.AlarmStatus.InFault())
                            {
                                if (bInFault == false)
                                {
                                    bInFault = true;
                                    if (objStatusSet.LastUpdated.CompareTo(mostCurrentAlarmTimestamp) > 0)
                                    {
                                        mostCurrentAlarmTimestamp = objStatusSet.LastUpdated;
                                    }
                                }
                            }
                        }
                    }
                }
            }

            // The fault flag is added back to the worst status when any continuous set was in
            // fault.
            if (bInFault)
            {
                worstStatus = new AlarmStatus(worstStatus.ID, true);
            }

            StatusServices.SystemStatus.Update(worstStatus, mostCurrentAlarmTimestamp);
        }

        #endregion Methods
    }
}
