/*
 * Reads alarm log data from the Express database by building SQL text in a StringBuilder and
 * turning each reader row into LorledorAlarm or filter-data objects. The paged listing and its
 * count share AlarmEntryBaseQuery, which picks the select list, and AlarmEntryFiltersQuery, which
 * adds the data_set join and the date, location and data-type conditions, so both filter the same
 * rows. The paged listing also runs GetAlarmAcknowlegements for the same filters and page, then
 * pairs the grouped acknowledgements with the alarm rows in order. The unacknowledged queries
 * build their own SQL around alarm_log_unacked. String filters pass through EscapeSqlStrings,
 * while integer ids are joined as they are.
 */
using DortaTra.Database;
using DortaTra.Database.DataSets;
using DortaTra.Database.Extensions;
using DortaTra.DataStructures;
using DortaTra.DataStructures.Alarming;
using DortaTra.WebServer.ExpressWrapper.DataConverters;
using DortaTra.WebServer.ExpressWrapper.Services.Data;
using System;
using System.Collections.Generic;
using System.Data;
using System.Linq;
using System.Text;
using db = DortaTra.Database.Database;

namespace DortaTra.WebServer.ExpressWrapper.Services.Log
{
    public class AlarmLogService : IAlarmLogService
    {
        /// <summary>
        /// Initializes a new instance of the <see cref="AlarmLogService"/> class.
        /// </summary>
        /// <param name="expressDB">A <see cref="DatabaseConnection" /> that provides access to the Express database</param>
        /// <param name="dataTypeService"></param>
        public AlarmLogService(DatabaseConnection expressDB, IDataTypeService dataTypeService)
        {
            // Every query in this class runs through this connection, and it also supplies
            // DateTimeToSql for the date filters.
            dbService = expressDB;

            // Only GetAlarmFilterData uses this, to turn data_type strings into data type objects.
            dtService = dataTypeService;
        }

        /// <summary>
        /// The Express Alarm Log Services.
        /// </summary>
        protected DatabaseConnection dbService;
        protected IDataTypeService dtService;

        /// <summary>
        /// Returns the alarms whose ids are in alarmIdList, each with at most one acknowledgement
        /// taken from the IncludeFirstAck join. No ORDER BY is added, so the rows come back in
        /// whatever order the database gives.
        /// </summary>
        public List<LorledorAlarm> GetAlarmEntries(IEnumerable<int> alarmIdList)
        {
            List<LorledorAlarm> entries = new List<LorledorAlarm>();

            // A null list gives an empty result without querying the database.
            if(alarmIdList == null)
            {
                return entries;
            }

            StringBuilder alarmQuery = AlarmEntryBaseQuery(AlarmQueryType.IncludeFirstAck);
            alarmQuery.AppendLine("Where al.id IN(");
            // The ids are ints, so joining them needs no quoting: ids 4 and 9 give "Where al.id
            // IN(4,9)".
            alarmQuery.Append(string.Join(",", alarmIdList));
            alarmQuery.Append(")");

            // A null reader is treated as having no rows, and the list stays empty.
            using (IDataReader reader = dbService.SqlSelect(alarmQuery.ToString()))
            {
                if (reader != null)
                {
                    while (reader.Read())
                    {
                        // Columns 0 to 5 follow the SELECT order in AlarmEntryBaseQuery: id,
                        // date_time, alarm_status, alarm_status_last, data_set_id and message.
                        AlarmStatus status = new AlarmStatus(reader.GetInt32(2));
                        AlarmStatus lastStatus = new AlarmStatus(reader.GetInt32(3));
                        // The data set is looked up by the data_set_id column before the null
                        // check on the next statement. DataSetId is read from the column itself,
                        // so only Source depends on the entry being present.
                        var dataSet = DataSetServices.Items[reader.GetInt32(4)];
                        LorledorAlarm dataLog = new LorledorAlarm
                        {
                            Id = reader.GetInt32(0),
                            Timestamp = reader.GetDateTime(1),
                            Message = reader.GetString(5),
                            Status = status.Name,
                            LastStatus = lastStatus.Name,
                            DataSetId = reader.GetInt32(4),
                            Source = dataSet==null?"":dataSet.Name(),
                        };

                        List<LorledorAcknowledgement> ackHistory = new List<LorledorAcknowledgement>();
                        // Column 6 is acknowledged_on from the left-joined ack subquery. It is
                        // DBNull when the alarm has no acknowledgement; in that case Ack stays
                        // unset and the history stays empty.
                        if (!reader.IsDBNull(6))
                        {
                            LorledorAcknowledgement ack = new LorledorAcknowledgement
                            {
                                EventId = dataLog.Id,
                                Date = reader.GetDateTime(6),
                                Message = reader.GetString(7),
                                User = reader.GetString(8),
                            };
                            ackHistory.Add(ack);
                            dataLog.Ack = ack;
                        }
                        // AckHistory is always set, either to an empty array or to a single
                        // acknowledgement.
                        dataLog.AckHistory = ackHistory.ToArray();

                        entries.Add(dataLog);
                    }
                }
            }

            return entries;
        }
        /// <summary>
        /// Queries the database for Alarm entries
        /// </summary>
        /// <param name="start">The date to start the query. The default is null which does not restrict the start time.</param>
        /// <param name="end">The date to stop the query. The default is null which does not restrict the end time.</param>
        /// <param name="page">The page number to return (one indexed, i.e. the first page is 1). The default is 1.</param>
        /// <param name="pageSize">The number of items to return per page, or null to retrieve all items.  The default is 1000.</param>
        /// <param name="locations">An array of location ids to restrict the event list to entries from those locations. The default is null which does not restrict the locations.</param>
        /// <param name="dataTypes">An array of data type strings to restrict the event list to entries with data from those data types. The default is null which does not restrict the data types.</param>
        /// <returns>A list of alarm log entries.</returns>
        public List<LorledorAlarm> GetAlarmEntries(DateTime? start = null, DateTime? end = null, int? page = 1, int? pageSize = 1000, int[] locations = null,
            string[] dataTypes = null)
        {
            List<LorledorAlarm> entries = new List<LorledorAlarm>();
            // Only the six alarm columns are selected; acknowledgements come from the separate
            // query further down.
            StringBuilder alarmQuery = AlarmEntryBaseQuery(AlarmQueryType.Alarm);
            alarmQuery = AlarmEntryFiltersQuery(alarmQuery, start, end, locations, dataTypes);
            // Newest first, with id breaking ties so that rows sharing a timestamp keep the same
            // order from page to page.
            alarmQuery.AppendLine("ORDER BY al.date_time Desc, al.id DESC");
            // Paging applies only when both values are given; a null in either returns every
            // matching row. Example: page 3 with pageSize 50 gives LIMIT 50 OFFSET 100, and page 1
            // gives OFFSET 0.
            if (page.HasValue && pageSize.HasValue)
            {
                alarmQuery.Append("LIMIT ");
                alarmQuery.Append(pageSize);
                alarmQuery.Append(" OFFSET ");
                alarmQuery.AppendLine((((page - 1) * pageSize)).ToString());
            }

            using (IDataReader reader = dbService.SqlSelect(alarmQuery.ToString()))
            {

                // This takes the same filters and page, so the histories cover only the alarms on
                // this page. It runs while the alarm reader is still open.
                List<AlarmAckHistory> alarmAcks = GetAlarmAcknowlegements(start, end, page, pageSize, locations, dataTypes);

                if (reader != null)
                {
                    while (reader.Read())
                    {
                        AlarmLogEntry entry = new AlarmLogEntry(reader.GetInt32(0),
                            reader.GetDateTime(1),
                            new AlarmStatus(reader.GetInt32(2)),
                            new AlarmStatus(reader.GetInt32(3)),
                            reader.GetInt32(4),
                            reader.GetString(5));
                        // alarmAcks is consumed from its head. A history attaches only when its
                        // alarm id matches the current row, so the pairing relies on both lists
                        // coming back in the same order. An alarm without acknowledgements leaves
                        // the head in place for a later row.
                        if (alarmAcks.Count > 0 && alarmAcks[0].AlarmLogEntryID == entry.ID)
                        {
                            entry.Acknowledgements = alarmAcks[0];
                            alarmAcks.RemoveAt(0);
                        }

                        entries.Add(new LorledorAlarm(entry));
                    }
                }
            }
            return entries;
        }

        /// <summary>
        /// Queries the database for the number of Alarm entries in the filter
        /// </summary>
        /// <param name="start">The date to start the query. The default is null which does not restrict the start time.</param>
        /// <param name="end">The date to stop the query. The default is null which does not restrict the end time.</param>
        /// <param name="locations">An array of location ids to restrict the event list to entries from those locations. The default is null which does not restrict the locations.</param>
        /// <param name="dataTypes">An array of data type strings to restrict the event list to entries with data from those data types. The default is null which does not restrict the data types.</param>
        /// <returns>A list of alarm count for the given filter.</returns>
        public int GetAlarmCount(DateTime? start = null, DateTime? end = null, int[] locations = null, string[] dataTypes = null)
        {
            int count = 0;

            // The Count base plus the same filters as the listing, with no ORDER BY or LIMIT,
            // gives the total across all pages.
            StringBuilder alarmQuery = AlarmEntryBaseQuery(AlarmQueryType.Count);
            alarmQuery = AlarmEntryFiltersQuery(alarmQuery, start, end, locations, dataTypes);

            using (IDataReader reader = dbService.SqlSelect(alarmQuery.ToString()))
            {
                if (reader != null)
                {
                    // Count(*) yields exactly one row, and its value is read from column 0.
                    reader.Read();
                    count = reader.GetInt32(0);
                }
            }

            return count;
        }

        /// <summary>
        /// Lists every data_set row with its location and instrument names. Rows are ordered by
        /// location, then virtual sets first, then by data type.
        /// </summary>
        public IEnumerable<LorledorAlarmFilterData> GetAlarmFilterData()
        {
            List<LorledorAlarmFilterData> filterData = new List<LorledorAlarmFilterData>();

            StringBuilder sqlQuery = new StringBuilder(1024);
            sqlQuery.AppendLine("SELECT ds.location_id, ds.units, ds.data_type, ds.channel, ds.is_virtual,");
            sqlQuery.AppendLine("s.name as instrument_name,");
            sqlQuery.AppendLine("l.name as location_name");
            sqlQuery.AppendLine("FROM data_set ds");
            // The left join keeps data sets that have no sensor. Their instrument name is NULL and
            // is mapped to an empty string below.
            sqlQuery.AppendLine("Left Join sensor s On ds.sensor_id = s.id");
            sqlQuery.AppendLine("Left Join location l On ds.location_id = l.id");
            sqlQuery.AppendLine("ORDER BY ds.location_id, is_virtual desc, ds.data_type");

            using (IDataReader reader = dbService.SqlSelect(sqlQuery.ToString()))
            {

                if (reader != null)
                {
                    while (reader.Read())
                    {
                        // GetDataType caches results by type string and returns a clone on each
                        // call, so each item holds its own data type object.
                        LorledorAlarmFilterData fDataItem = new LorledorAlarmFilterData
                        {
                            LocationId = reader.GetInt32(0),
                            Units = reader.GetString(1),
                            DataType = dtService.GetDataType(reader.GetString(2)),
                            Channel = reader.GetInt32(3),
                            IsVirtual = reader.GetBoolean(4),
                            InstrumentName = reader.IsDBNull(5) ? "" : reader.GetString(5),
                            LocationName = reader.GetString(6),
                        };
                        filterData.Add(fDataItem);
                    }
                }
            }

            return filterData;
        }

        /// <summary>
        /// Unlike GetAlarmEntries, page and pageSize default to null here, so by default every
        /// unacknowledged alarm is returned. No acknowledgement data is attached.
        /// </summary>
        public List<LorledorAlarm> GetUnAcknowledgedAlarmEntries(DateTime? start = null, DateTime? end = null, int? page = null, int? pageSize = null, int[] locations = null,
            string[] dataTypes = null)
        {
            List<LorledorAlarm> entries = new List<LorledorAlarm>();
            StringBuilder entryQuery = new StringBuilder(1024);

            bool locationFilterSet = locations != null && locations.Length != 0;
            bool dataTypeFilterSet = dataTypes != null && dataTypes.Length != 0;

            entryQuery.AppendLine("SELECT al.id, al.date_time, al.alarm_status, al.alarm_status_last, al.data_set_id, al.message");
            entryQuery.AppendLine("FROM alarm_log al,");
            // The derived table is listed in FROM and then narrowed by the WHERE on al.id =
            // ual.alarm_log_id. This keeps only alarms that have a row in alarm_log_unacked.
            entryQuery.AppendLine("(SELECT alarm_log_id FROM alarm_log_unacked) ual");

            //  locations and types require a join with data_set table
            if (locationFilterSet || dataTypeFilterSet)
            {
                // The join is added only when a filter needs ds columns, since the date filters
                // use al alone.
                entryQuery.AppendLine("LEFT JOIN data_set ds ON al.data_set_id = ds.id");
            }

            // This condition opens the WHERE clause, so every filter after it begins with AND.
            entryQuery.AppendLine("WHERE al.id = ual.alarm_log_id");

            if (start.HasValue)
            {
                entryQuery.Append("AND al.date_time >= ");
                entryQuery.AppendLine(dbService.Convert.DateTimeToSql(start.Value));
            }

            if (end.HasValue)
            {
                entryQuery.Append("AND al.date_time <= ");
                entryQuery.AppendLine(dbService.Convert.DateTimeToSql(end.Value));
            }

            if (locationFilterSet)
            {
                entryQuery.Append("AND ds.location_id IN(");
                entryQuery.Append(string.Join(",", locations));
                entryQuery.AppendLine(")");
            }

            if (dataTypeFilterSet)
            {
                entryQuery.Append("AND ds.data_type IN('");
                // Each type is escaped and wrapped in quotes: types A and O'B give IN('A','O''B').
                entryQuery.Append(string.Join("','", EscapeSqlStrings(dataTypes)));
                entryQuery.AppendLine("')");
            }

            entryQuery.AppendLine("ORDER BY al.date_time DESC, al.id DESC");


            if (page.HasValue && pageSize.HasValue)
            {
                entryQuery.Append("LIMIT ");
                entryQuery.Append(pageSize);
                entryQuery.Append(" OFFSET ");
                entryQuery.AppendLine((((page - 1) * pageSize)).ToString());
            }

            using (IDataReader reader = dbService.SqlSelect(entryQuery.ToString()))
            {

                if (reader != null)
                {
                    while (reader.Read())
                    {
                        AlarmLogEntry entry = new AlarmLogEntry(reader.GetInt32(0),
                            reader.GetDateTime(1),
                            new AlarmStatus(reader.GetInt32(2)),
                            new AlarmStatus(reader.GetInt32(3)),
                            reader.GetInt32(4),
                            reader.GetString(5));

                        entries.Add(new LorledorAlarm(entry));
                    }
                }
            }

            return entries;
        }

        /// <summary>
        /// Builds the same FROM and WHERE as GetUnAcknowledgedAlarmEntries but selects Count(*)
        /// with no ordering or paging, so the count matches the unpaged list.
        /// </summary>
        public int GetUnAcknowledgedAlarmCount(DateTime? start = null, DateTime? end = null, int[] locations = null, string[] dataTypes = null)
        {
            int count = 0;
            StringBuilder countQuery = new StringBuilder(1024);

            bool locationFilterSet = locations != null && locations.Length != 0;
            bool dataTypeFilterSet = dataTypes != null && dataTypes.Length != 0;

            countQuery.AppendLine("SELECT Count(*)");
            countQuery.AppendLine("FROM alarm_log al,");
            countQuery.AppendLine("(SELECT alarm_log_id FROM alarm_log_unacked) ual");

            //  locations and types require a join with data_set table
            if (locationFilterSet || dataTypeFilterSet)
            {
                countQuery.AppendLine("LEFT JOIN data_set ds ON al.data_set_id = ds.id");
            }

            countQuery.AppendLine("WHERE al.id = ual.alarm_log_id");

            if (start.HasValue)
            {
                countQuery.Append("AND al.date_time >= ");
                countQuery.AppendLine(dbService.Convert.DateTimeToSql(start.Value));
            }

            if (end.HasValue)
            {
                countQuery.Append("AND al.date_time <= ");
                countQuery.AppendLine(dbService.Convert.DateTimeToSql(end.Value));
            }

            if (locationFilterSet)
            {
                countQuery.Append("AND ds.location_id IN(");
                countQuery.Append(string.Join(",", locations));
                countQuery.AppendLine(")");
            }

            if (dataTypeFilterSet)
            {
                countQuery.Append("AND ds.data_type IN('");
                countQuery.Append(string.Join("','", EscapeSqlStrings(dataTypes)));
                countQuery.AppendLine("')");
            }

            using (IDataReader reader = dbService.SqlSelect(countQuery.ToString()))
            {
                if (reader != null)
                {
                    reader.Read();
                    count = reader.GetInt32(0);
                }
            }
            return count;
        }

        /// <summary>
        /// Returns one AlarmAckHistory for each alarm that has acknowledgements, limited to the
        /// alarms on the requested page.
        /// </summary>
        protected List<AlarmAckHistory> GetAlarmAcknowlegements(DateTime? start = null, DateTime? end = null, int? page = null, int? pageSize = null, int[] locations = null,
            string[] dataTypes = null)
        {
            List<AlarmAckHistory> ackHistories = new List<AlarmAckHistory>();
            StringBuilder ackQuery = new StringBuilder(1024);

            bool locationFilterSet = locations != null && locations.Length != 0;
            bool dataTypeFilterSet = dataTypes != null && dataTypes.Length != 0;

            ackQuery.AppendLine("SELECT ak.alarm_log_id, ak.data_set_id, ak.alarm_date_time, ak.entered_on, ak.entered_by, ak.message");
            ackQuery.AppendLine("FROM alarm_log_ack as ak,");
            // The subquery repeats the listing's join, filters, ORDER BY and LIMIT/OFFSET, so it
            // picks the same page of alarm ids as GetAlarmEntries.
            ackQuery.AppendLine("(SELECT al.id");
            ackQuery.AppendLine("FROM alarm_log al");
            ackQuery.AppendLine("Inner Join data_set ds On al.data_set_id = ds.id");
            // This condition is always true, so each optional filter can begin with AND.
            ackQuery.AppendLine("WHERE 42 = 42");

            if (start.HasValue)
            {
                ackQuery.Append("AND al.date_time >= ");
                ackQuery.AppendLine(dbService.Convert.DateTimeToSql(start.Value));
            }

            if (end.HasValue)
            {
                ackQuery.Append("AND al.date_time <= ");
                ackQuery.AppendLine(dbService.Convert.DateTimeToSql(end.Value));
            }

            if (locationFilterSet)
            {
                ackQuery.Append("AND ds.location_id IN(");
                ackQuery.Append(string.Join(",", locations));
                ackQuery.AppendLine(")");
            }

            if (dataTypeFilterSet)
            {
                ackQuery.Append("AND ds.data_type IN('");
                ackQuery.Append(string.Join("','", EscapeSqlStrings(dataTypes)));
                ackQuery.AppendLine("')");
            }

            ackQuery.AppendLine("ORDER BY al.date_time DESC, al.id DESC");
            if (page.HasValue && pageSize.HasValue)
            {
                ackQuery.Append("LIMIT ");
                ackQuery.Append(pageSize);
                ackQuery.Append(" OFFSET ");
                ackQuery.AppendLine((((page - 1) * pageSize)).ToString());
            }
            ackQuery.AppendLine(") as al");

            ackQuery.AppendLine("WHERE ak.alarm_log_id = al.id");
            // The grouping loop below needs all rows for one alarm to be adjacent. Within an
            // alarm, the newest entered_on comes first.
            ackQuery.AppendLine("ORDER BY ak.alarm_date_time DESC, ak.alarm_log_id DESC, ak.entered_on DESC");

            using (IDataReader reader = dbService.SqlSelect(ackQuery.ToString()))
            {
                if (reader != null)
                {
                    AlarmAckHistory ackHistory = null;
                    while (reader.Read())
                    {
                        // A new history starts whenever the alarm id changes: rows for ids 9, 9
                        // and 7 give two histories, 9 with two acks and 7 with one.
                        if (ackHistory == null || ackHistory.AlarmLogEntryID != reader.GetInt32(0))
                        {
                            ackHistory = new AlarmAckHistory(reader.GetInt32(0));
                            ackHistories.Add(ackHistory);
                        }
                        ackHistory.Add(new AlarmAck(ackHistory.AlarmLogEntryID,
                            reader.GetInt32(1),
                            reader.GetDateTime(2),
                            reader.GetDateTime(3),
                            reader.GetString(4),
                            reader.GetString(5)));
                    }
                }
            }

            return ackHistories;
        }

        /// <summary>
        /// Builds only the SELECT and FROM part; callers append joins, WHERE, ordering and paging.
        /// Count selects Count(*), Alarm selects the six alarm columns, and IncludeFirstAck adds
        /// three ack columns at indexes 6 to 8 plus a left join.
        /// </summary>
        protected StringBuilder AlarmEntryBaseQuery(AlarmQueryType queryType)
        {
            StringBuilder alarmQuery = new StringBuilder(1024);

            //  some select statements are not included with a count
            if (queryType.Equals(AlarmQueryType.Count))
            {
                alarmQuery.AppendLine("SELECT Count(*)");
            }

            if (queryType.Equals(AlarmQueryType.Alarm) || queryType.Equals(AlarmQueryType.IncludeFirstAck))
            {
                alarmQuery.AppendLine("SELECT al.id, al.date_time, al.alarm_status, al.alarm_status_last, al.data_set_id, al.message");
            }

            if (queryType.Equals(AlarmQueryType.IncludeFirstAck))
            {
                alarmQuery.Append(", alak.acknowledged_on, alak.message as acknowledgement_message, alak.entered_by as 'user'");
            }

            alarmQuery.AppendLine("FROM alarm_log al");

            // The subquery groups acks by alarm_log_id and takes the latest entered_on, so each
            // alarm joins to at most one ack row. Alarms without acks still appear, with NULL ack
            // columns.
            if (queryType.Equals(AlarmQueryType.IncludeFirstAck))
            {
                alarmQuery.AppendLine("Left Join (");
                alarmQuery.AppendLine("Select alarm_log_id, Max(entered_on) as acknowledged_on, message, entered_by");
                alarmQuery.AppendLine("From alarm_log_ack");
                alarmQuery.AppendLine("Group By alarm_log_id)");
                alarmQuery.AppendLine("alak on alak.alarm_log_id = al.id");
            }

            return alarmQuery;
        }

        /// <summary>
        /// Appends to the builder it is given and returns that same builder. The inner join drops
        /// alarms whose data_set_id has no data_set row, in listings and counts alike.
        /// </summary>
        protected StringBuilder AlarmEntryFiltersQuery(StringBuilder baseQuery, DateTime? start = null, DateTime? end = null, int[] locations = null,
            string[] dataTypes = null)
        {
            bool locationFilterSet = locations != null && locations.Length != 0;
            bool dataTypeFilterSet = dataTypes != null && dataTypes.Length != 0;

            baseQuery.AppendLine("Inner Join data_set ds On al.data_set_id = ds.id");
            baseQuery.AppendLine("WHERE 42 = 42");

            if (start.HasValue)
            {
                baseQuery.Append("AND al.date_time >= ");
                // start and end are inclusive bounds, and DateTimeToSql renders each one as SQL
                // text.
                baseQuery.AppendLine(dbService.Convert.DateTimeToSql(start.Value));
            }

            if (end.HasValue)
            {
                baseQuery.Append("AND al.date_time <= ");
                baseQuery.AppendLine(dbService.Convert.DateTimeToSql(end.Value));
            }

            if (locationFilterSet)
            {
                baseQuery.Append("AND ds.location_id IN(");
                baseQuery.Append(string.Join(",", locations));
                baseQuery.AppendLine(")");
            }

            if (dataTypeFilterSet)
            {
                baseQuery.Append("AND ds.data_type IN('");
                baseQuery.Append(string.Join("','", EscapeSqlStrings(dataTypes)));
                baseQuery.AppendLine("')");
            }

            return baseQuery;
        }

        /// <summary>
        /// Doubles single quotes so the values can be placed inside quoted SQL literals.
        /// </summary>
        private static IEnumerable<string> EscapeSqlStrings(IEnumerable<string> values)
        {
            // O'Neil becomes O''Neil. A null stays null, and string.Join writes it as an empty
            // string, which gives ''.
            return values.Select(value => value == null ? null : value.Replace("'", "''"));
        }

        // introduced to simplify log queries
        protected enum AlarmQueryType
        {
            /// <summary>
            /// Selects the six alarm columns.
            /// </summary>
            Alarm,
            /// <summary>
            /// Selects Count(*) only.
            /// </summary>
            Count,
            /// <summary>
            /// Selects the alarm columns plus the latest acknowledgement's date, message and user.
            /// </summary>
            IncludeFirstAck
        }
    }
}
