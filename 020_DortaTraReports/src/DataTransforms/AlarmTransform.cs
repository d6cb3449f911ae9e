/*
 * Builds alarm report entries by reading transitions from alarm_log, each joined to its data set
 * and latest acknowledgement, and pairing each alarm raise with the clearance that ends it.
 * AlarmLogEntries hands off to BuildAlarmLogEntries, which merges three query results: the
 * transitions inside the requested window, the last qualifying transition per data set before it,
 * and the first per data set after it. The merged rows are sorted and grouped by location and data
 * set. AssembleDataSetEntries then walks each group in time order, using IsClosure to decide
 * whether the next row clears the current one and GetAlarmedSampleCount to count data points
 * between them. All SQL is assembled as text and run through the shared DatabaseConnection, which
 * also formats the dates.
 */
using DortaTra.DataStructures.Alarming;
using DortaTra.Database;
using DortaTra.Reports.Models;
using System;
using System.Collections.Generic;
using System.Data;
using System.Linq;
using System.Text;

namespace DortaTra.Reports.DataTransforms
{
    /// <summary>
    /// AlarmTransform class
    /// </summary>
    public class AlarmTransform : IAlarmTransform
    {
        #region Fields

        /// <summary>
        /// normalStates
        /// </summary>
        protected AlarmStatusID[] normalStates = {
                AlarmStatusID.Normal,
                AlarmStatusID.FaultNormal
            };

        /// <summary>
        /// alarmStates
        /// </summary>
        protected AlarmStatusID[] alarmStates = {
                AlarmStatusID.Warning,
                AlarmStatusID.Alarm,
                AlarmStatusID.FaultWarning,
                AlarmStatusID.FaultAlarm
            };

        /// <summary>
        /// dbService
        /// </summary>
        protected DatabaseConnection dbService;

        #endregion

        /// <summary>
        /// AlarmTransform
        /// </summary>
        public AlarmTransform(DatabaseConnection dbConn)
        {
            // Every query and date conversion in this class goes through this connection; it is
            // stored as given, with no null check.
            dbService = dbConn;
        }

        /// <summary>
        /// Alarm Log Entries
        /// </summary>
        public IEnumerable<ReportAlarmLogEntry> AlarmLogEntries(DateTime startDate, DateTime endDate,
            int[] locations = null, string[] dataTypes = null)
        {
            // BuildAlarmLogEntries returns a filled list, so all queries run during this call
            // rather than when the sequence is enumerated.
            return BuildAlarmLogEntries(startDate, endDate, locations, dataTypes);
        }

        /// <summary>
        /// Gets Alarm Report Entries
        /// </summary>
        public List<ReportAlarmLogEntry> GetAlarmReportEntries(DateTime start, DateTime end, int[] locations = null,
            string[] dataTypes = null)
        {
            // A null or empty filter array adds no clause, so it selects all locations or all data
            // types rather than none.
            var hadLocations = locations != null && locations.Length > 0;
            var hadDataTypes = dataTypes != null && dataTypes.Length > 0;
            var values = new List<ReportAlarmLogEntry>();
            var sqlBuilder = new StringBuilder(1024);

            // The select list has a fixed order that the reader loop reads by index: 1 date_time,
            // 2 alarm_status, 3 alarm_status_last, 4 message, 5 data_set_id, 6 location_id, 7
            // data_type, 12 entered_on, 13 entered_by, 14 acknowledgement message. Reordering
            // these columns means changing every index below.
            sqlBuilder.AppendLine("Select al.id, al.date_time, al.alarm_status, al.alarm_status_last,");
            sqlBuilder.AppendLine("al.message, al.data_set_id, ds.location_id, ds.data_type, ds.channel, ds.units, ds.is_virtual, ds.aggregate_type,");
            sqlBuilder.AppendLine("ala.entered_on, ala.entered_by, ala.message acknowledgement_message");
            sqlBuilder.AppendLine("FROM alarm_log al");
            sqlBuilder.AppendLine("Inner Join data_set ds On al.data_set_id = ds.id");
            // The left join keeps alarms that have no acknowledgement, leaving columns 12 to 14
            // null. The subquery groups by alarm_log_id, so each alarm joins at most one
            // acknowledgement row, dated with max(entered_on).
            sqlBuilder.AppendLine("Left Join (");
            sqlBuilder.AppendLine("Select alarm_log_id, max(entered_on)entered_on, entered_by, message");
            sqlBuilder.AppendLine("From alarm_log_ack");
            sqlBuilder.AppendLine("Group By alarm_log_id");
            sqlBuilder.AppendLine(") ala On ala.alarm_log_id = al.id");

            // Restrict SQL by data received start
            sqlBuilder.AppendLine("WHERE 42 = 42");
            // The always-true 42 = 42 above lets this and every later clause begin with AND. The
            // start bound here and the end bound below are both inclusive, so a transition stamped
            // exactly at start or end falls inside the window.
            sqlBuilder.Append("AND al.date_time >= Datetime(");
            sqlBuilder.Append(dbService.Convert.DateTimeToSql(start));
            sqlBuilder.AppendLine(")");

            // Restrict SQL by datetime received end
            sqlBuilder.Append("AND al.date_time <= Datetime(");
            sqlBuilder.Append(dbService.Convert.DateTimeToSql(end));
            sqlBuilder.AppendLine(")");

            // Restrict SQL by location
            if (hadLocations)
            {
                // Location ids are integers joined straight into the list, for example {3, 7}
                // becomes IN(3,7).
                sqlBuilder.Append("AND ds.location_id IN(");
                sqlBuilder.Append(string.Join(",", locations));
                sqlBuilder.AppendLine(")");
            }

            // Restrict SQL by data type
            if (hadDataTypes)
            {
                sqlBuilder.Append("AND ds.data_type IN('");
                // Each data type is quoted, with embedded single quotes doubled and null turned
                // into an empty string, for example {"temp", "o'clock"} becomes
                // IN('temp','o''clock').
                sqlBuilder.Append(string.Join("','", dataTypes.Select(d => (d ?? string.Empty).Replace("'", "''"))));
                sqlBuilder.AppendLine("')");
            }

            // Keeps only rows that cross between the two state sets: a normal-to-alarm raise or an
            // alarm-to-normal clearance. A change inside one set, such as Warning to Alarm, is
            // left out.
            sqlBuilder.AppendLine("And (");
            sqlBuilder.Append("(al.alarm_status_last IN(");
            sqlBuilder.Append(string.Join(",", normalStates.Select(s => (int)s)));
            sqlBuilder.Append(") And al.alarm_status IN(");
            sqlBuilder.Append(string.Join(",", alarmStates.Select(s => (int)s)));
            sqlBuilder.AppendLine("))");
            sqlBuilder.Append("Or (");
            sqlBuilder.Append("al.alarm_status_last IN(");
            sqlBuilder.Append(string.Join(",", alarmStates.Select(s => (int)s)));
            sqlBuilder.Append(") And al.alarm_status IN(");
            sqlBuilder.Append(string.Join(",", normalStates.Select(s => (int)s)));
            sqlBuilder.AppendLine("))");
            sqlBuilder.AppendLine(")");

            // Order By
            sqlBuilder.AppendLine("ORDER BY ds.location_id, al.data_set_id, al.date_time");

            // The using block disposes the reader; a null reader gives an empty list rather than
            // an exception.
            using (var reader = dbService.SqlSelect(sqlBuilder.ToString()))
            {
                if (reader != null)
                {
                    while (reader.Read())
                    {
                        // Nullable columns are checked with IsDBNull first, while date_time,
                        // data_set_id, location_id and both status columns are read directly and
                        // must be non-null. DateTimeAlarmCleared and SampleCount stay unset here
                        // and are filled later by AssembleDataSetEntries.
                        var entry = new ReportAlarmLogEntry
                        {
                            AcknowledgedByUser = reader.IsDBNull(13) ? null : reader.GetString(13),
                            AcknowledgedMessage = reader.IsDBNull(14) ? null : reader.GetString(14),
                            DataSetId = reader.GetInt32(5),
                            DataType = reader.IsDBNull(7) ? null : reader.GetString(7),
                            DateTimeAlarmAcknowledged = reader.IsDBNull(12) ? null : (DateTime?)reader.GetDateTime(12),
                            DateTimeAlarmRaised = reader.GetDateTime(1),
                            Location = reader.GetInt32(6),
                            Message = reader.IsDBNull(4) ? null : reader.GetString(4),
                            PreviousStatus = (AlarmStatusID)reader.GetInt32(3),
                            Status = (AlarmStatusID)reader.GetInt32(2)
                        };

                        values.Add(entry);
                    }
                }
            }

            return values;
        }

        /// <summary>
        /// Get Next Alarm Report Entries
        /// </summary>
        public List<ReportAlarmLogEntry> GetNextAlarmReportEntries(DateTime date, int[] locations = null,
            string[] dataTypes = null)
        {
            var hadLocations = locations != null && locations.Length > 0;
            var hadDataTypes = dataTypes != null && dataTypes.Length > 0;
            var values = new List<ReportAlarmLogEntry>();
            var sqlBuilder = new StringBuilder(1024);

            // Same query shape and filters as GetAlarmReportEntries, but with only a lower bound;
            // min(date_time) with the grouping below gives one row per data set, dated at its
            // earliest qualifying transition after date.
            sqlBuilder.AppendLine("Select al.id, min(al.date_time) date_time, al.alarm_status, al.alarm_status_last,");
            sqlBuilder.AppendLine("al.message, al.data_set_id, ds.location_id, ds.data_type, ds.channel, ds.units, ds.is_virtual, ds.aggregate_type,");
            sqlBuilder.AppendLine("ala.entered_on, ala.entered_by, ala.message acknowledgement_message");
            sqlBuilder.AppendLine("FROM alarm_log al");
            sqlBuilder.AppendLine("Inner Join data_set ds On al.data_set_id = ds.id");
            sqlBuilder.AppendLine("Left Join (");
            sqlBuilder.AppendLine("Select alarm_log_id, max(entered_on)entered_on, entered_by, message");
            sqlBuilder.AppendLine("From alarm_log_ack");
            sqlBuilder.AppendLine("Group By alarm_log_id");
            sqlBuilder.AppendLine(") ala On ala.alarm_log_id = al.id");

            // Restrict SQL by data received start
            sqlBuilder.AppendLine("WHERE 42 = 42");
            // Strictly after date, so a transition exactly at the report end, already returned by
            // the inclusive range query, is not returned a second time.
            sqlBuilder.Append("AND al.date_time > Datetime(");
            sqlBuilder.Append(dbService.Convert.DateTimeToSql(date));
            sqlBuilder.AppendLine(")");

            // Restrict SQL by location
            if (hadLocations)
            {
                sqlBuilder.Append("AND ds.location_id IN(");
                sqlBuilder.Append(string.Join(",", locations));
                sqlBuilder.AppendLine(")");
            }

            // Restrict SQL by data type
            if (hadDataTypes)
            {
                sqlBuilder.Append("AND ds.data_type IN('");
                sqlBuilder.Append(string.Join("','", dataTypes.Select(d => (d ?? string.Empty).Replace("'", "''"))));
                sqlBuilder.AppendLine("')");
            }

            sqlBuilder.AppendLine("And (");
            sqlBuilder.Append("(al.alarm_status_last IN(");
            sqlBuilder.Append(string.Join(",", normalStates.Select(s => (int)s)));
            sqlBuilder.Append(") And al.alarm_status IN(");
            sqlBuilder.Append(string.Join(",", alarmStates.Select(s => (int)s)));
            sqlBuilder.AppendLine("))");
            sqlBuilder.Append("Or (");
            sqlBuilder.Append("al.alarm_status_last IN(");
            sqlBuilder.Append(string.Join(",", alarmStates.Select(s => (int)s)));
            sqlBuilder.Append(") And al.alarm_status IN(");
            sqlBuilder.Append(string.Join(",", normalStates.Select(s => (int)s)));
            sqlBuilder.AppendLine("))");
            sqlBuilder.AppendLine(")");
            sqlBuilder.AppendLine("GROUP BY al.data_set_id");

            // Order By
            sqlBuilder.AppendLine("ORDER BY ds.location_id, al.data_set_id");

            // Rows are mapped exactly as in GetAlarmReportEntries, so these column indices must
            // stay in step with that method.
            using (var reader = dbService.SqlSelect(sqlBuilder.ToString()))
            {
                if (reader != null)
                {
                    while (reader.Read())
                    {
                        var entry = new ReportAlarmLogEntry
                        {
                            AcknowledgedByUser = reader.IsDBNull(13) ? null : reader.GetString(13),
                            AcknowledgedMessage = reader.IsDBNull(14) ? null : reader.GetString(14),
                            DataSetId = reader.GetInt32(5),
                            DataType = reader.IsDBNull(7) ? null : reader.GetString(7),
                            DateTimeAlarmAcknowledged = reader.IsDBNull(12) ? null : (DateTime?)reader.GetDateTime(12),
                            DateTimeAlarmRaised = reader.GetDateTime(1),
                            Location = reader.GetInt32(6),
                            Message = reader.IsDBNull(4) ? null : reader.GetString(4),
                            PreviousStatus = (AlarmStatusID)reader.GetInt32(3),
                            Status = (AlarmStatusID)reader.GetInt32(2)
                        };

                        values.Add(entry);
                    }
                }
            }

            return values;
        }

        /// <summary>
        /// GetPreviousAlarmReportEntries
        /// </summary>
        public List<ReportAlarmLogEntry> GetPreviousAlarmReportEntries(DateTime date, int[] locations = null,
            string[] dataTypes = null)
        {
            var hadLocations = locations != null && locations.Length > 0;
            var hadDataTypes = dataTypes != null && dataTypes.Length > 0;
            var values = new List<ReportAlarmLogEntry>();
            var sqlBuilder = new StringBuilder(1024);

            // max(date_time) with the grouping below gives one row per data set, dated at its
            // latest qualifying transition before date.
            sqlBuilder.AppendLine("Select al.id, max(al.date_time) date_time, al.alarm_status, al.alarm_status_last,");
            sqlBuilder.AppendLine("al.message, al.data_set_id, ds.location_id, ds.data_type, ds.channel, ds.units, ds.is_virtual, ds.aggregate_type,");
            sqlBuilder.AppendLine("ala.entered_on, ala.entered_by, ala.message acknowledgement_message");
            sqlBuilder.AppendLine("FROM alarm_log al");
            sqlBuilder.AppendLine("Inner Join data_set ds On al.data_set_id = ds.id");
            sqlBuilder.AppendLine("Left Join (");
            sqlBuilder.AppendLine("Select alarm_log_id, max(entered_on)entered_on, entered_by, message");
            sqlBuilder.AppendLine("From alarm_log_ack");
            sqlBuilder.AppendLine("Group By alarm_log_id");
            sqlBuilder.AppendLine(") ala On ala.alarm_log_id = al.id");

            // Restrict SQL by data received start
            sqlBuilder.AppendLine("WHERE 42 = 42");
            // Strictly before date, so these rows never overlap the inclusive start of the range
            // query.
            sqlBuilder.Append("AND al.date_time < Datetime(");
            sqlBuilder.Append(dbService.Convert.DateTimeToSql(date));
            sqlBuilder.AppendLine(")");

            // Restrict SQL by location
            if (hadLocations)
            {
                sqlBuilder.Append("AND ds.location_id IN(");
                sqlBuilder.Append(string.Join(",", locations));
                sqlBuilder.AppendLine(")");
            }

            // Restrict SQL by data type
            if (hadDataTypes)
            {
                sqlBuilder.Append("AND ds.data_type IN('");
                sqlBuilder.Append(string.Join("','", dataTypes.Select(d => (d ?? string.Empty).Replace("'", "''"))));
                sqlBuilder.AppendLine("')");
            }

            sqlBuilder.AppendLine("And (");
            sqlBuilder.Append("(al.alarm_status_last IN(");
            sqlBuilder.Append(string.Join(",", normalStates.Select(s => (int)s)));
            sqlBuilder.Append(") And al.alarm_status IN(");
            sqlBuilder.Append(string.Join(",", alarmStates.Select(s => (int)s)));
            sqlBuilder.AppendLine("))");
            sqlBuilder.Append("Or (");
            sqlBuilder.Append("al.alarm_status_last IN(");
            sqlBuilder.Append(string.Join(",", alarmStates.Select(s => (int)s)));
            sqlBuilder.Append(") And al.alarm_status IN(");
            sqlBuilder.Append(string.Join(",", normalStates.Select(s => (int)s)));
            sqlBuilder.AppendLine("))");
            sqlBuilder.AppendLine(")");
            sqlBuilder.AppendLine("GROUP BY al.data_set_id");

            // Order By
            sqlBuilder.AppendLine("ORDER BY ds.location_id, al.data_set_id");

            // Same index-based mapping as the other two queries; a change to the select list must
            // be made in all three.
            using (var reader = dbService.SqlSelect(sqlBuilder.ToString()))
            {
                if (reader != null)
                {
                    while (reader.Read())
                    {
                        var entry = new ReportAlarmLogEntry
                        {
                            AcknowledgedByUser = reader.IsDBNull(13) ? null : reader.GetString(13),
                            AcknowledgedMessage = reader.IsDBNull(14) ? null : reader.GetString(14),
                            DataSetId = reader.GetInt32(5),
                            DataType = reader.IsDBNull(7) ? null : reader.GetString(7),
                            DateTimeAlarmAcknowledged = reader.IsDBNull(12) ? null : (DateTime?)reader.GetDateTime(12),
                            DateTimeAlarmRaised = reader.GetDateTime(1),
                            Location = reader.GetInt32(6),
                            Message = reader.IsDBNull(4) ? null : reader.GetString(4),
                            PreviousStatus = (AlarmStatusID)reader.GetInt32(3),
                            Status = (AlarmStatusID)reader.GetInt32(2)
                        };

                        values.Add(entry);
                    }
                }
            }

            return values;
        }

        /// <summary>
        /// Get Alarmed Sample Count
        /// </summary>
        public int GetAlarmedSampleCount(int dataSetId, DateTime start, DateTime? end)
        {
            // Stays 0 when the reader is null or returns no row.
            var result = 0;
            var sqlBuilder = new StringBuilder(1024);

            sqlBuilder.AppendLine("Select Count(*)");
            sqlBuilder.AppendLine("FROM data_point dp");
            // The id is an int, so it is written straight into the SQL text.
            sqlBuilder.Append("WHERE dp.data_set_id = ");
            sqlBuilder.AppendLine(dataSetId.ToString());

            // Restrict SQL by received start
            sqlBuilder.Append("AND dp.date_time >= Datetime(");
            // Start is inclusive and end, when given, exclusive, so a sample stamped exactly at
            // the next transition is not counted.
            sqlBuilder.Append(dbService.Convert.DateTimeToSql(start));
            sqlBuilder.AppendLine(")");

            // With no end, the count runs to the newest data point of the data set, as used for an
            // interval with no later transition.
            if (end.HasValue)
            {
                // Restrict SQL by received end
                sqlBuilder.Append("AND dp.date_time < Datetime(");
                sqlBuilder.Append(dbService.Convert.DateTimeToSql(end.Value));
                sqlBuilder.AppendLine(")");
            }

            using (var reader = dbService.SqlSelect(sqlBuilder.ToString()))
            {
                if (reader != null)
                {
                    while (reader.Read())
                    {
                        // Count(*) returns a single row; the loop keeps the last value read.
                        result = reader.GetInt32(0);
                    }
                }
            }

            return result;
        }

        /// <summary>
        /// AssembleDataSetEntries
        /// </summary>
        protected List<ReportAlarmLogEntry> AssembleDataSetEntries(List<ReportAlarmLogEntry> sortedEntries)
        {
            // An empty list is returned unchanged.
            if (sortedEntries.Count < 1)
                return sortedEntries;

            // The input list is consumed: rows are removed from the front until it is empty, so
            // callers must pass a list they no longer need.
            ReportAlarmLogEntry entry = null;
            var entries = new List<ReportAlarmLogEntry>();
            while (sortedEntries.Count > 0)
            {
                // The earliest remaining transition starts the next report entry.
                entry = sortedEntries[0];
                sortedEntries.Remove(entry);
                if (sortedEntries.Count > 0)
                {
                    // The following transition of the same data set is the candidate closure.
                    var closure = sortedEntries[0];
                    // A closure is recognized when the next row's previous status equals this
                    // row's status, directly or through GetAlternativeStatus. If it does not
                    // match, that row stays in the list and starts the next entry.
                    if (this.IsClosure(entry.Status, closure.PreviousStatus))
                    {
                        // The clearance row is merged into this entry and dropped, so a raise and
                        // its clearance yield one report entry. For example, a raise at 10:00
                        // followed by a row at 10:30 whose previous status matches gives one entry
                        // raised at 10:00 and cleared at 10:30.
                        entry.DateTimeAlarmCleared = closure.DateTimeAlarmRaised;
                        sortedEntries.Remove(closure);
                    }

                    // Samples are counted up to the next transition's time whether or not it was a
                    // closure; with the 10:00 and 10:30 rows above, data points from 10:00 up to
                    // just before 10:30 are counted.
                    entry.SampleCount = GetAlarmedSampleCount(entry.DataSetId, entry.DateTimeAlarmRaised, closure.DateTimeAlarmRaised);
                }
                else
                {
                    // The last row has no later transition, so it stays uncleared and its samples
                    // are counted with no upper bound.
                    entry.SampleCount = GetAlarmedSampleCount(entry.DataSetId, entry.DateTimeAlarmRaised, null);
                }

                entries.Add(entry);
            }

            // One entry per interval, in the same time order as the input.
            return entries;
        }

        /// <summary>
        /// BuildAlarmLogEntries
        /// </summary>
        protected List<ReportAlarmLogEntry> BuildAlarmLogEntries(DateTime startDate, DateTime endDate, int[] locations = null,
            string[] dataTypes = null)
        {
            // Transitions inside the window, inclusive at both ends.
            var reportEntries = GetAlarmReportEntries(startDate, endDate, locations, dataTypes);
            // Per data set, the last transition before the window, kept only when it left the data
            // set in an alarm state, so an alarm already active at startDate has a raise row to
            // pair.
            var previousReportEntries = GetPreviousAlarmReportEntries(startDate, locations, dataTypes).Where(e => alarmStates.Contains(e.Status));
            // Per data set, the first transition after the window, kept only when it is an
            // alarm-to-normal clearance, so an alarm still active at endDate can be given its
            // clearing time.
            var nextReportEntries = GetNextAlarmReportEntries(endDate, locations, dataTypes).Where(e => alarmStates.Contains(e.PreviousStatus) && normalStates.Contains(e.Status));

            // The added rows lie strictly outside the window, so appending them adds no
            // duplicates; the sort below moves them into place.
            reportEntries.AddRange(previousReportEntries);
            reportEntries.AddRange(nextReportEntries);

            // Pairing in AssembleDataSetEntries needs this order: location, then data set, then
            // time. Each data set of a location is paired as its own sequence, so a clearance is
            // never taken for the closure of another data set's alarm.
            var groupedEntries = reportEntries.OrderBy(e => e.Location).ThenBy(e => e.DataSetId).ThenBy(e => e.DateTimeAlarmRaised).ThenBy(e => e.DataSetId).GroupBy(e => new { e.Location, e.DataSetId }).ToList();
            var finalEntries = new List<ReportAlarmLogEntry>();
            foreach (var group in groupedEntries)
            {
                // Each group gets a fresh list from ToList, which AssembleDataSetEntries empties;
                // GroupBy keeps groups in first-appearance order and rows in sorted order, so time
                // order is kept.
                finalEntries.AddRange(AssembleDataSetEntries(group.ToList()));
            }

            // Entries come out ordered by location, then data set, with each data set's entries in
            // time order.
            return finalEntries;
        }

        /// <summary>
        /// Is Closure
        /// </summary>
        protected bool IsClosure(AlarmStatusID start, AlarmStatusID end)
        {
            // Example: if end has value 52, alternativeStatus is 12, so a start of 52 or 12 counts
            // as a closure and any other value does not.
            var alternativeStatus = GetAlternativeStatus(end);
            return start == end || start == alternativeStatus;
        }

        /// <summary>
        /// Get Alternative Status
        /// </summary>
        protected AlarmStatusID GetAlternativeStatus(AlarmStatusID status)
        {
            // Negative values have no alternative and map to themselves, so IsClosure then needs
            // an exact match.
            if ((int)status < 0)
                return status;

            // Values below 40 shift up by 40 and the rest shift down by 40, so 5 maps to 45 and 45
            // back to 5, while 85 maps to 45.
            return ((int)status < 40) ? status + 40 : status - 40;
        }
    }
}
