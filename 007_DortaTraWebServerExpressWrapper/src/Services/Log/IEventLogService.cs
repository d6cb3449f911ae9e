using System;
using System.Collections.Generic;
using DortaTra.Database;
using DortaTra.WebServer.ExpressWrapper.DataConverters;

namespace DortaTra.WebServer.ExpressWrapper.Services.Log
{
	/// <summary>
	/// Queries the event log; the paged overload defaults to page 1 with 1000 rows.
	/// </summary>
	public interface IEventLogService
	{
		//
		// Summary:
		//     Retrieves a collection of the Last <pageSize> Event Log entries from the database,
		//     paged using the start and end date parameters.
		//
		// Parameters:
		//   start:
		//     The date to start looking for log entries
		//
		//   end:
		//     The date to end looking for log entries
		//
		//   page:
		//     The page number to retrieve
		//
		//   pageSize:
		//     The number of items to retrieve
		//
		//   users:
		//     An optional collection of username values, where only those users' log entries
		//     will be returned. When empty or null, all users' log entries will be returned.
		IEnumerable<LorledorEvent> GetEventLogEntries(DateTime? start = null, DateTime? end = null, int? page = 1,
			int? pageSize = 1000, LorledorEventType[] eventTypes = null, string[] users = null);

		//
		// Summary:
		//     Returns the total number of event log entries available for report generation.
		//
		// Parameters:
		//   start:
		//     The date to start looking for log entries
		//
		//   end:
		//     The date to end looking for log entries.
		//
		//   eventTypes:
		//     An optional collection of LogLevel objects, where only log entries of the specified
		//     LogLevels will be returned. When empty or null, all log entries will be returned.
		//
		//   users:
		//     An optional collection of username values, where only those users' log entries
		//     will be returned. When empty or null, all users' log entries will be returned.
		//
		// Returns:
		//     The count of log entries that match the filter parameters.
		int GetEventLogCount(DateTime? start = null, DateTime? end = null, LorledorEventType[] eventTypes = null,
			string[] users = null);
		//
		// Summary:
		//     Queries the database and returns the unique list of users that created log entries.
		IEnumerable<string> GetEventLogUsers();

		//
		// Summary:
		//     Returns list of all log entry types that are defined in the database minus Startup
		//     and Shutdown. In particular, this list is used to record log entries in the database
		//     and does not include the Startup or Shutdown types which are generated on the
		//     fly in the WebserverMain.
		IEnumerable<LorledorEventType> GetEventLogTypes();
	}
}
