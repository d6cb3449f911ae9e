using System;
using System.Collections.Generic;
using System.Data;
using System.Linq;
using System.Text;
using DortaTra.Database;
using DortaTra.DataStructures.Alarming;

namespace DortaTra.WebServer.ExpressWrapper.Services.Log
{
    /// <summary>
    /// Reads event log rows, their counts, distinct types and distinct users by building SQL text.
    /// </summary>
    public class EventLogService : IEventLogService
    {

        /// <summary>
        /// Initializes a new instance of the <see cref="EventLogService"/> class.
        /// </summary>
        /// <param name="expressDB">A <see cref="DatabaseConnection" /> that provides access to the Express database</param>
        public EventLogService(DatabaseConnection expressDB)
        {
            dbService = expressDB;
        }


        /// <summary>
        /// The Express Event Log Services.
        /// </summary>
        protected DatabaseConnection dbService;



        /// <summary>
        /// Queries the database for the number of Event Log entries
        /// </summary>
        /// <param name="start">The date to start the query. The default is null which does not restrict the start time.</param>
        /// <param name="end">The date to stop the query. The default is null which does not restrict the end time.</param>
        /// <param name="eventTypes">An array of event types to restrict the event list to entries with one of the given event types.  The default is null which does not restrict the event types.</param>
        /// <param name="users">An array of usernames to restrict the event list to entries matching one of the given users. The default is null which does not restrict the users.</param>
        /// <returns>The number of events matching the filter</returns>
        public int GetEventLogCount(DateTime? start = null, DateTime? end = null, LorledorEventType[] eventTypes = null, string[] users = null)
        {
            int count = 0;
            StringBuilder sqlQuery = new StringBuilder(1024);
            bool eventTypeFilterSet = eventTypes != null && eventTypes.Length != 0;
            bool userFilterSet = users != null && users.Length != 0;

            sqlQuery.AppendLine("SELECT Count(el.id)");
            sqlQuery.AppendLine("FROM event_log el");
            // "42 = 42" is always true, so each optional filter can begin with AND.
            sqlQuery.AppendLine("Where 42 = 42");
            if (start.HasValue)
            {
                sqlQuery.Append("AND el.date_time >= ");
                sqlQuery.AppendLine(dbService.Convert.DateTimeToSql(start.Value));
            }

            if (end.HasValue)
            {
                sqlQuery.Append("AND el.date_time <= ");
                sqlQuery.AppendLine(dbService.Convert.DateTimeToSql(end.Value));
            }

            if (eventTypeFilterSet)
            {
                sqlQuery.Append("AND el.type IN(");
                // Event types are filtered by their integer enum value, so no quoting is needed.
                sqlQuery.Append(string.Join(",", eventTypes.Select(e => (int)e.Type)));
                sqlQuery.AppendLine(")");
            }

            if (userFilterSet)
            {
                sqlQuery.Append("AND el.user_name IN('");
                // User names are quote-doubled and wrapped in single quotes inside the IN list.
                sqlQuery.Append(string.Join("','", EscapeSqlStrings(users)));
                sqlQuery.AppendLine("')");
            }

            // GetEventLogEntries must use the same filter clauses, so that this count matches the
            // paged total.
            using (IDataReader reader = dbService.SqlSelect(sqlQuery.ToString()))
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
        /// Queries the database for Event Log entries
        /// </summary>
        /// <param name="start">The date to start the query. The default is null which does not restrict the start time.</param>
        /// <param name="end">The date to stop the query. The default is null which does not restrict the end time.</param>
        /// <param name="page">The page number to return (one indexed, i.e. the first page is 1). The default is 1.</param>
        /// <param name="pageSize">The number of items to return per page, or null to retrieve all items.  The default is 1000.</param>
        /// <param name="eventTypes">An array of event types to restrict the event list to entries with one of the given event types.  The default is null which does not restrict the event types.</param>
        /// <param name="users">An array of usernames to restrict the event list to entries matching one of the given users. The default is null which does not restrict the users.</param>
        /// <returns>An IEnumerable<LorledorEvent> object containing the events</returns>
        public IEnumerable<LorledorEvent> GetEventLogEntries(DateTime? start = null, DateTime? end = null, int? page = 1, int? pageSize = 1000, LorledorEventType[] eventTypes = null, string[] users = null)
        {
            List<LorledorEvent> logEntries = new List<LorledorEvent>();
            StringBuilder sqlQuery = new StringBuilder(1024);
            bool eventTypeFilterSet = eventTypes != null && eventTypes.Length != 0;
            bool userFilterSet = users != null && users.Length != 0;

            sqlQuery.AppendLine("SELECT el.id, el.date_time, el.type, el.user_name, el.message");
            sqlQuery.AppendLine("FROM event_log el");
            sqlQuery.AppendLine("Where 42 = 42");
            if (start.HasValue)
            {
                sqlQuery.Append("AND el.date_time >= ");
                sqlQuery.AppendLine(dbService.Convert.DateTimeToSql(start.Value));
            }

            if (end.HasValue)
            {
                sqlQuery.Append("AND el.date_time <= ");
                sqlQuery.AppendLine(dbService.Convert.DateTimeToSql(end.Value));
            }

            if (eventTypeFilterSet)
            {
                sqlQuery.Append("AND el.type IN(");
                sqlQuery.Append(string.Join(",", eventTypes.Select(e => (int)e.Type)));
                sqlQuery.AppendLine(")");
            }

            if (userFilterSet)
            {
                sqlQuery.Append("AND el.user_name IN('");
                sqlQuery.Append(string.Join("','", EscapeSqlStrings(users)));
                sqlQuery.AppendLine("')");
            }

            // The secondary id sort keeps page boundaries stable when timestamps are equal.
            sqlQuery.AppendLine("ORDER BY el.date_time Desc, el.id DESC");

            if (page.HasValue && pageSize.HasValue)
            {
                sqlQuery.Append("LIMIT ");
                sqlQuery.Append(pageSize);
                sqlQuery.Append(" OFFSET ");
                // The offset is (page - 1) * pageSize. For example, page 2 with pageSize 1000
                // gives OFFSET 1000.
                sqlQuery.AppendLine((((page - 1) * pageSize)).ToString());
            }

            using (IDataReader reader = dbService.SqlSelect(sqlQuery.ToString()))
            {
                if (reader != null)
                {
                    while (reader.Read())
                    {
                        LorledorEvent lorledorLog= new LorledorEvent(reader.GetInt32(0),
                            reader.GetDateTime(1),
                            reader.GetInt32(2),
                            reader.GetString(3),     
                            reader.GetString(4));
                        logEntries.Add(lorledorLog);
                    }
                }
            }

            return logEntries;
        }

        /// <summary>
        /// Queries the database for a list of Event Log Types
        /// </summary>
        /// <returns>An IEnumerable<LorledorEventType> object containing the event types</returns>
        public IEnumerable<LorledorEventType> GetEventLogTypes()
        {
            List<LorledorEventType> logTypes = new List<LorledorEventType>();
            StringBuilder typeQuery = new StringBuilder(1024);

            typeQuery.AppendLine("SELECT Distinct(el.type)");
            typeQuery.AppendLine("FROM event_log el");

            using (IDataReader reader = dbService.SqlSelect(typeQuery.ToString()))
            {
                if (reader != null)
                {
                    while (reader.Read())
                    {
                        // Every stored integer is cast to LorledorLogEntryType, including values
                        // the enum does not define.
                        LorledorEventType lorledorType= new LorledorEventType((LorledorLogEntryType)reader.GetInt32(0));
                        logTypes.Add(lorledorType);
                    }
                }
            }

            //  This sort is necessary because of the unknown type
            return logTypes.OrderBy(e => e.Name).ToArray();
        }

        /// <summary>
        /// Queries the database for a list of Event Log users
        /// </summary>
        /// <returns>An IEnumerable<string> object containing the unique log user names</returns>
        public IEnumerable<string> GetEventLogUsers()
        {
            List<string> userList = new List<string>();
            StringBuilder userQuery = new StringBuilder(1024);

            // The column is aliased so that ORDER BY can refer to it by name.
            userQuery.AppendLine("SELECT Distinct(el.user_name) user");
            userQuery.AppendLine("FROM event_log el");
            userQuery.AppendLine("ORDER BY user");

            using (IDataReader reader = dbService.SqlSelect(userQuery.ToString()))
            {
                if (reader != null)
                {
                    while (reader.Read())
                    {
                        // GetString is called with no NULL check on user_name.
                        userList.Add(reader.GetString(0));
                    }
                }
            }

            return userList;
        }

        /// <summary>
        /// Doubles single quotes so the values can be placed inside quoted SQL literals.
        /// </summary>
        private static IEnumerable<string> EscapeSqlStrings(IEnumerable<string> values)
        {
            return values.Select(value => value == null ? null : value.Replace("'", "''"));
        }
    }
}
