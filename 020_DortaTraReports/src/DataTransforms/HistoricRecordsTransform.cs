using System;
using System.Collections.Generic;
using System.Data;
using System.Linq;
using DortaTra.DataStructures.DataSets;
using DortaTra.Database;
using DortaTra.Database.DataSets;
using DortaTra.DataStructures.Alarming;

namespace DortaTra.Reports.DataTransforms {
    /// <summary>
    /// A transformer, used to get records
    /// </summary>
    public class HistoricRecordsTransform : IHistoricRecordsTransform {
        /// <summary>
        /// DatabaseConnection for use later on
        /// </summary>
        protected DatabaseConnection Database;

        /// <summary>
        /// Main constructor for class
        /// </summary>
        /// <param name="dbConn">Database connection</param>
        public HistoricRecordsTransform(DatabaseConnection dbConn) {
            Database = dbConn;
        }

        /// <summary>
        /// Maps a stored status code to a short label. The codes go in steps of 10, and 40 to 70
        /// are the fault variants of None, Normal, Warning and Alarm.
        /// </summary>
        public static string GetStatusLabel(int data) {
            switch (data) {
                case -10:
                    return "?";
                case 0:
                    return "~";
                case 10:
                    return "N";
                case 20:
                    return "W";
                case 30:
                    return "A";
                case 40:
                    return "F-~";
                case 50:
                    return "F-N";
                case 60:
                    return "F-W";
                case 70:
                    return "F-A";
                default:
                    return "Undefined"; // This should never be seen
            }
        }

        /// <summary>
        /// Same codes as GetStatusLabel, but returns the long text.
        /// </summary>
        public static string GetStatusText(int data) {
            switch (data) {
                case -10:
                    return "Unknown";
                case 0:
                    return "None";
                case 10:
                    return "Normal";
                case 20:
                    return "Warning";
                case 30:
                    return "Alarm";
                case 40:
                    return "Fault-None";
                case 50:
                    return "Fault-Norm";
                case 60:
                    return "Fault-Warn";
                case 70:
                    return "Fault-Alarm";
                default:
                    return "Undefined"; // This should never be seen
            }
        }

        /// <summary>
        /// Gets records from the sqlite database
        /// </summary>
        /// <param name="startDate">Start date that we are to pull records from</param>
        /// <param name="endDate">End date that we are to pull records from</param>
        /// <param name="location">Location of the datapoint</param>
        /// <param name="dataTypes">enumarable list of datatypes</param>
        /// <returns>Report records grouped by their time stamp</returns>
        public IEnumerable<LorledorDataReportRecord> GetRecords(DateTime startDate, DateTime endDate, int location, IEnumerable<string> dataTypes) {
            var allRecordsForNow = new List<LorledorRecord>();
            // The list form is kept because SetChannel uses each data type's index to choose one
            // of the four channels.
            var dataTypesArray = dataTypes as List<string> ?? dataTypes.ToList();
            foreach (var dataType in dataTypesArray) {
                var records = GetRecordsOne(startDate, endDate, location, dataType);
                allRecordsForNow.AddRange(records);
            }
            // Records that share an exact timestamp across data types are merged into one report
            // row.
            var grouped = allRecordsForNow.GroupBy(item => item.TimeStamp);
            var mapped = new List<LorledorDataReportRecord>();

            foreach (var set in grouped) {
                var r = new LorledorDataReportRecord();
                foreach (var item in set) {
                    r.TimeStamp = item.TimeStamp;
                    // Each grouped record fills its own channel. A fifth data type or later is
                    // silently dropped because SetChannel only handles indexes 0 to 3.
                    SetChannel(r, item, dataTypesArray);
                }
                mapped.Add(r);
            }
            return mapped;
        }
        public IEnumerable<LorledorRecord> GetRecordsOne(DateTime startDate, DateTime endDate, int location, string dataTypes) {
            var recordsResult = GetRawRecords(startDate, endDate, location, dataTypes).OrderBy(record => record.TimeStamp);
            var records = recordsResult.ToList();
            if (records.Any()) {
                // The alarm logs are ordered by time and include one log before the range and one
                // after it, so the status at the range edges can be resolved.
                var alarmLogResult = GetRawAlarmLogs(startDate, endDate, location, dataTypes).OrderBy(alarmLog => alarmLog.TimeStamp);
                // Use a queue for fast constant time pulling/peeking of the next alarm logs
                var alarmLogsQueue = new Queue<LorledorAlarmLog>();
                foreach (var alarmLog in alarmLogResult) {
                    alarmLogsQueue.Enqueue(alarmLog);
                }
                LorledorAlarmLog currentLog = null;
                LorledorAlarmLog nextLog = null;
                // With no alarm logs at all, the records come back with their default status.
                if (!UpdateLogDomain(ref alarmLogsQueue, ref currentLog, ref nextLog)) {
                    return records;
                }
                foreach (var record in records) {
                    // Moves the log window forward until nextLog starts at or after this record.
                    // When the queue runs out, the last pair is kept.
                    while (record.TimeStamp > nextLog?.TimeStamp) {
                        if (!UpdateLogDomain(ref alarmLogsQueue, ref currentLog, ref nextLog)) {
                            break; // we have updated the last alarm, log
                        }
                    }
                    /* We know that the alarm log is still within range as the next line will make sure of this */
                    if (record.TimeStamp >= currentLog.TimeStamp && record.TimeStamp < nextLog?.TimeStamp) {
                        record.Status = currentLog.CurrentAlarmStatus;
                        record.Alarm = currentLog;
                        // A record is verified when the next log confirms that the status it
                        // leaves is this one.
                        if (currentLog.CurrentAlarmStatus == nextLog.LastAlarmStatus) {
                            record.Verified = true;
                        }
                        continue;
                    }
                    /* This is a catch if we have exhausted our alarm logs */
                    if (record.TimeStamp >= currentLog.TimeStamp && nextLog == null) {
                        record.Status = currentLog.CurrentAlarmStatus;
                        record.Alarm = currentLog;
                        record.Verified = true;
                    }
                    // We are in a log that would be in the queue next
                    else if (alarmLogsQueue.Count > 0 && record.TimeStamp >= nextLog?.TimeStamp &&
                             record.TimeStamp < alarmLogsQueue.Peek().TimeStamp) {
                        record.Status = nextLog.CurrentAlarmStatus;
                        record.IsFirstAlarm = true;
                        record.Alarm = nextLog;
                        if (nextLog.CurrentAlarmStatus == alarmLogsQueue.Peek().LastAlarmStatus) {
                            record.Verified = true;
                        }
                        // The window has been consumed out of step here, so it moves forward one
                        // more time to stay aligned with the queue.
                        UpdateLogDomain(ref alarmLogsQueue, ref currentLog, ref nextLog);
                    } else {
                        // This is a catch if we have already missed some alarm logs
                        if (nextLog != null) {
                            record.Status = nextLog.CurrentAlarmStatus;
                            record.Alarm = nextLog;
                        }
                        record.Verified = false;
                    }
                }
            }
            return records;
        }

        /// <summary>
        /// Works like GetRecordsOne for a single dataset, one page at a time, ordered by date_time
        /// with LIMIT and OFFSET. The alarm logs reach only to the last timestamp on the page.
        /// </summary>
        public IEnumerable<LorledorRecord> GetRecordsSkipPaging(int datasetId, DateTime startDateTime, DateTime endDateTime, int pageSize = 100, int skipCount = 0) {
            IEnumerable<LorledorRecord> records = null;
            var query = GetRecordsQuerySkipPages("data_point", datasetId, startDateTime, endDateTime, pageSize, skipCount);
            var dataResults = Database.SqlSelect(query);

            records = GetConcreteRecords(dataResults);
            if (records.Any()) {
                var alarmLogResult = GetAlarmLogs(datasetId, startDateTime, records.LastOrDefault().TimeStamp);
                // Use a queue for fast constant time pulling/peeking of the next alarm logs
                var alarmLogsQueue = new Queue<LorledorAlarmLog>();
                foreach (var alarmLog in alarmLogResult) {
                    alarmLogsQueue.Enqueue(alarmLog);
                }
                LorledorAlarmLog currentLog = null;
                LorledorAlarmLog nextLog = null;
                if (!UpdateLogDomain(ref alarmLogsQueue, ref currentLog, ref nextLog)) {
                    return records;
                }
                foreach (var record in records) {
                    // As in GetRecordsOne, a single alarm log leaves nextLog null.
                    while (record.TimeStamp > nextLog?.TimeStamp) {
                        if (!UpdateLogDomain(ref alarmLogsQueue, ref currentLog, ref nextLog)) {
                            break; // we have updated the last alarm, log
                        }
                    }
                    /* We know that the alarm log is still within range as the next line will make sure of this */
                    if (record.TimeStamp >= currentLog.TimeStamp && record.TimeStamp < nextLog?.TimeStamp) {
                        record.Status = currentLog.CurrentAlarmStatus;
                        if (currentLog.CurrentAlarmStatus == nextLog.LastAlarmStatus) {
                            record.Verified = true;
                        }
                    } else if (nextLog == null && record.TimeStamp >= currentLog.TimeStamp) { // This is a catch if we have exhausted our alarm logs
                        record.Status = currentLog.CurrentAlarmStatus;
                        record.Verified = true;
                    } else if (alarmLogsQueue.Count > 0 && record.TimeStamp >= nextLog.TimeStamp &&
                               record.TimeStamp < alarmLogsQueue.Peek().TimeStamp) { // We are in a log that would be in the queue next
                        record.Status = nextLog.CurrentAlarmStatus;
                        if (nextLog.CurrentAlarmStatus == alarmLogsQueue.Peek().LastAlarmStatus) {
                            record.Verified = true;
                        }
                        UpdateLogDomain(ref alarmLogsQueue, ref currentLog, ref nextLog);
                    } else { // This is a catch if we have already missed some alarm logs
                        if (nextLog != null) {
                            record.Status = nextLog.CurrentAlarmStatus;
                        }
                        record.Verified = false;
                    }
                }
            }
            return records;
        }

        private IEnumerable<LorledorAlarmLog> GetAlarmLogs(int datasetId, DateTime startDateTime, DateTime endDateTime) {
            var alarmLogs = new List<LorledorAlarmLog>();
            // GetLastAlarmLog
            var nextOldestAlarmLogQuery = GetPreviousOrPostRecord("alarm_log", datasetId, startDateTime, true);
            var alarmLogsOldest = Database.SqlSelect(nextOldestAlarmLogQuery);
            var concreteOldestAlarmLog = GetConcreteAlarmLogs(alarmLogsOldest);

            // GetAlarmLogs
            var query = GetRecordsQuery("alarm_log", datasetId, startDateTime, endDateTime);
            var alarmLogsForRange = Database.SqlSelect(query);
            var concreteAlarmLogs = GetConcreteAlarmLogs(alarmLogsForRange);

            // GetFirstAlarmLog
            var futureQuery = GetPreviousOrPostRecord("alarm_log", datasetId, endDateTime, false);
            var alarmLogsFuture = Database.SqlSelect(futureQuery);
            var concreteFutureAlarmLog = GetConcreteAlarmLogs(alarmLogsFuture);

            // The order is previous, then in range, then future, which keeps the list sorted when
            // the in-range query is ascending.
            alarmLogs.AddRange(concreteOldestAlarmLog);
            alarmLogs.AddRange(concreteAlarmLogs);
            alarmLogs.AddRange(concreteFutureAlarmLog);
            return alarmLogs;
        }

        /// <summary>
        /// Columns are read by position: id, date_time, alarm_status, alarm_status_last, message.
        /// Every alarm_log query here and GetRawAlarmLogs select these columns in this order.
        /// </summary>
        private List<LorledorAlarmLog> GetConcreteAlarmLogs(IDataReader results) {
            var alarmLogs = new List<LorledorAlarmLog>();
            while (results.Read()) {
                alarmLogs.Add(new LorledorAlarmLog {
                    DataRecordId = results.GetInt32(0),
                    TimeStamp = results.GetDateTime(1),
                    CurrentAlarmStatus = results.GetInt32(2),
                    Message = results.GetString(4),
                    LastAlarmStatus = results.GetInt32(3)
                });
            }
            return alarmLogs;
        }

        /// <summary>
        /// Columns are read by position: id, data_set_id, val, date_time, status, data_type, units.
        /// The stored status in column 4 is not used.
        /// </summary>
        private List<LorledorRecord> GetConcreteRecords(IDataReader results) {
            var records = new List<LorledorRecord>();
            while (results.Read()) {
                var r = new LorledorRecord {
                    DataRecordId = results.GetInt32(0),
                    DataSetId = results.GetInt32(1),
                    TimeStamp = results.GetDateTime(3),
                    Value = results.GetFloat(2),
                    DataType = results.GetString(5)
                };
                var foundUnits = new Units(results.GetString(6));
                var returnType = UnitServices.GetDefault(new DataType(r.DataType));
                // Values are converted to the default units for their data type only when a
                // conversion exists. Otherwise the stored units are kept as they are.
                if (foundUnits.TypeString != returnType.TypeString) {
                    if (UnitServices.CanConvert(foundUnits, returnType)) {
                        r.Value = (float)UnitServices.Convert(r.Value, foundUnits, returnType);
                    }
                }
                records.Add(r);
            }
            return records;
        }

        private string GetDateFilter(DateTime startDate, DateTime endDate) {
            // SQL BETWEEN includes both ends, so records exactly at the start or end time are
            // returned.
            return "BETWEEN " + Database.Convert.DateTimeToSql(startDate) + " and " + Database.Convert.DateTimeToSql(endDate);
        }

        private string GetLocationTypeFilter(int location, string dataType) {
            // Single quotes in the data type are doubled so the value stays inside its SQL string
            // literal. A null data type becomes an empty string.
            return string.Format("data_set.location_id = {0} and data_set.data_type = '{1}'", location, (dataType ?? string.Empty).Replace("'", "''"));
        }

        private string GetPreviousOrPostRecord(string tableName, int datasetId, DateTime timestamp, bool previous) {
            return previous
                ? $"select id, date_time, alarm_status, alarm_status_last, message from {tableName} where data_set_id = {datasetId} and date_time < {Database.Convert.DateTimeToSql(timestamp)} ORDER BY date_time DESC LIMIT 1"
                : $"select id, date_time, alarm_status, alarm_status_last, message from {tableName} where data_set_id = {datasetId} and date_time > {Database.Convert.DateTimeToSql(timestamp)} ORDER BY date_time ASC LIMIT 1";
        }

        /// <summary>
        /// Gets raw alarm logs from database
        /// </summary>
        /// <param name="startDateTime">Start date that we are to pull alarm logs from</param>
        /// <param name="endDateTime">End date that we are to pull alarm logs from</param>
        /// <param name="location">Location of the datapoint</param>
        /// <param name="dataType">dataType of the datapoint</param>
        /// <returns></returns>
        private IEnumerable<LorledorAlarmLog> GetRawAlarmLogs(DateTime startDateTime, DateTime endDateTime, int location, string dataType) {
            var alarmLogs = "select alarm_log.id, alarm_log.date_time, alarm_log.alarm_status, alarm_log.alarm_status_last, alarm_log.message";
            var innerJoin = " from alarm_log join data_set on alarm_log.data_set_id = data_set.id";
            var locationDataTypeFilter = GetLocationTypeFilter(location, dataType);
            // The Previous alarm log was the last active for this datatype and datalocation
            var previousAlarmLogQuery = alarmLogs + innerJoin + " where date_time < " + Database.Convert.DateTimeToSql(startDateTime) + " and " + locationDataTypeFilter + " ORDER BY date_time DESC LIMIT 1";
            // This is our search range for data points
            var query = alarmLogs + innerJoin + " where date_time " + GetDateFilter(startDateTime, endDateTime) + " and " + locationDataTypeFilter;
            // This is used to get the first upcoming alarm log for this data location and type
            var futureQuery = alarmLogs + innerJoin + " where date_time > " + Database.Convert.DateTimeToSql(endDateTime) + " and " + locationDataTypeFilter + " ORDER BY date_time ASC LIMIT 1";
            var alarmLogsForRange = new List<LorledorAlarmLog>();
            // This fetches our very last alarm log that is currently relevant to our range. If we get none its only indicitave that the sensor has been in the same alarm mode
            var lastAlarmLog = Database.SqlSelect(previousAlarmLogQuery);
            var concretePreviousAlarmLogs = GetConcreteAlarmLogs(lastAlarmLog);
            // Add them to our list
            alarmLogsForRange.AddRange(concretePreviousAlarmLogs);
            // Get the alarm logs in our range, this shows the boundries of different alarm modes
            var yetAnotherSet = Database.SqlSelect(query);
            var concreteOtherAlarmLogs = GetConcreteAlarmLogs(yetAnotherSet);
            // Add our alarm logs into our list
            alarmLogsForRange.AddRange(concreteOtherAlarmLogs);
            // We need to get the first alarm that doesn't contain the date range, this is used to calculate the validity of our alarms in relation to the alarm log following them
            var lastFutureSet = Database.SqlSelect(futureQuery);
            var concreteFutureAlarmLogs = GetConcreteAlarmLogs(lastFutureSet);
            alarmLogsForRange.AddRange(concreteFutureAlarmLogs);
            return alarmLogsForRange;
        }

        /// <summary>
        /// Gets raw records from database
        /// </summary>
        /// <param name="startDate">Start date that we are to pull records from</param>
        /// <param name="endDate">End date that we are to pull records from</param>
        /// <param name="location">Location of the datapoint</param>
        /// <param name="dataType">dataType of the datapoint</param>
        /// <returns></returns>
        private IEnumerable<LorledorRecord> GetRawRecords(DateTime startDate, DateTime endDate, int location, string dataType) {
            var selectStatement = "Select data_point.rowid, data_point.data_set_id, data_point.val, data_point.date_time, data_point.status, data_set.data_type, data_set.units";
            var from = "from data_point join data_set on data_point.data_set_id = data_set.id";
            var dataRange = $"where data_point.date_time {GetDateFilter(startDate, endDate)}";
            var locationDataTypeFilter = $"and {GetLocationTypeFilter(location, dataType)}";
            var query = $"{selectStatement} {from} {dataRange} {locationDataTypeFilter}";

            var result = Database.SqlSelect(query);
            return GetConcreteRecords(result);
        }

        private string GetRecordsQuery(string tableName, int datasetId, DateTime startDateTime, DateTime endDateTime) {
            return $"select id, date_time, alarm_status, alarm_status_last, message from {tableName} where data_set_id = {datasetId} and date_time >= {Database.Convert.DateTimeToSql(startDateTime)} and date_time <= {Database.Convert.DateTimeToSql(endDateTime)} ORDER BY date_time ASC";
        }

        private string GetRecordsQuerySkipPages(string tableName, int datasetId, DateTime startDateTime, DateTime endDateTime, int pageSize, int skipCount) {
            return $"select {tableName}.rowid, data_set_id, val, date_time, status, data_set.data_type, data_set.units from {tableName} join data_set on data_set_id = data_set.id where data_set_id = {datasetId} and date_time >= {Database.Convert.DateTimeToSql(startDateTime)} and date_time <= {Database.Convert.DateTimeToSql(endDateTime)} ORDER BY date_time ASC LIMIT {pageSize} OFFSET {skipCount}";
        }

        private void SetChannel(LorledorDataReportRecord x, LorledorRecord t, List<string> dataTypesArray) {
            var i = dataTypesArray.IndexOf(t.DataType);
            var channel = new LorledorDataReportChannel(t);
            switch (i) {
                case 0: {
                        x.channel1 = channel;
                        break;
                    }
                case 1: {
                        x.channel2 = channel;
                        break;
                    }
                case 2: {
                        x.channel3 = channel;
                        break;
                    }
                case 3: {
                        x.channel4 = channel;
                        break;
                    }
            }
        }

        /// <summary>
        /// Moves the window (currentLog, nextLog) forward by one log and returns false when the
        /// queue is empty. On the first call it loads both logs, and nextLog is null if only one
        /// log exists.
        /// </summary>
        private bool UpdateLogDomain(ref Queue<LorledorAlarmLog> alarmLogsQueue, ref LorledorAlarmLog currentLog, ref LorledorAlarmLog nextLog) {
            if (alarmLogsQueue.Count < 1) {
                return false;
            }
            // The nextLog is null but currentLog is set only after an earlier call found a single
            // log, and in that case the queue was already empty.
            if (nextLog == null) {
                nextLog = alarmLogsQueue.Dequeue();
                if (currentLog == null) {
                    currentLog = nextLog;
                    nextLog = alarmLogsQueue.Count > 0 ? alarmLogsQueue.Dequeue() : null;
                }
            } else {
                currentLog = nextLog;
                nextLog = alarmLogsQueue.Dequeue();
            }
            return true;
        }

        /// <summary>
        /// Internal type for sortorting Alarm log objects
        /// </summary>
        public class LorledorAlarmLog {
            public int CurrentAlarmStatus { get; set; }
            public int DataRecordId { get; set; }
            public int DataSetId { get; set; }
            public int LastAlarmStatus { get; set; }
            public string Message { get; set; }
            public DateTime TimeStamp { get; set; }
        }
        public class LorledorDataReportChannel {
            public LorledorDataReportChannel(LorledorRecord record) {
                this.record = record;
            }
            /// <summary>
            /// This throws if the record never had an alarm log attached.
            /// </summary>
            public string AlarmMessage => record.Alarm.Message;
            public string DataType => record.DataType;
            public bool InAlarm => record.Status == (int) AlarmStatusID.Alarm || record.Status == (int) AlarmStatusID.FaultAlarm;
            /// <summary>
            /// Every status from FaultNone upward counts as a fault.
            /// </summary>
            public bool InFault => record.Status >= (int) AlarmStatusID.FaultNone;
            public bool InWarning => record.Status == (int) AlarmStatusID.Warning || record.Status == (int) AlarmStatusID.FaultWarning;
            public bool IsFirstAlarm => record.IsFirstAlarm;
            public string StatusText => GetStatusLabel(record.Status);
            public float Value => record.Value;
            private readonly LorledorRecord record;
        }
        public class LorledorDataReportRecord {
            public LorledorDataReportChannel channel1 { get; set; }
            public LorledorDataReportChannel channel2 { get; set; }
            public LorledorDataReportChannel channel3 { get; set; }
            public LorledorDataReportChannel channel4 { get; set; }
            public DateTime TimeStamp { get; set; }
            
        }
        public class LorledorRecord {
            public LorledorAlarmLog Alarm { get; set; }
            public string ChannelNumber { get; set; }
            public int DataRecordId { get; set; }
            public int DataSetId { get; set; }
            public string DataType { get; set; }
            public bool IsFirstAlarm { get; set; }
            public int Status { get; set; }
            public DateTime TimeStamp { get; set; }
            public float Value { get; set; }
            public bool Verified { get; set; }
        }
    }
}
