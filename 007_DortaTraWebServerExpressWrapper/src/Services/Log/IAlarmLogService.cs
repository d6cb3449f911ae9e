using System;
using System.Collections.Generic;
using DortaTra.WebServer.ExpressWrapper.DataConverters;

namespace DortaTra.WebServer.ExpressWrapper.Services.Log
{
	/// <summary>
	/// Queries the alarm log; the paged overload defaults to page 1 with 1000 rows.
	/// </summary>
	public interface IAlarmLogService
	{
		
		//
		// Summary:
		//     Retrieves a collection of the specified Alarm Log entries from the database.
		//
		// Parameters:
		//   alarmIdList:
		//     An array of ID values to return.
		List<LorledorAlarm> GetAlarmEntries(IEnumerable<int> alarmIdList);

		
		//
		// Summary:
		//     Retrieves a collection of the Last <pageSize> Alarm Log entries from the database,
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
		//   dataTypes:
		//     An optional collection of data types that will be retrieved. When empty or null,
		//     all types will be retrieved.
		List<LorledorAlarm> GetAlarmEntries(DateTime? start = null, DateTime? end = null, int? page = 1,
			int? pageSize = 1000, int[] locations = null, string[] dataTypes = null);

		
		//
		// Summary:
		//     Returns the total number of alarm log entries available for report generation.
		//
		// Parameters:
		//   start:
		//     The date to start looking for log entries
		//
		//   end:
		//     The date to end looking for log entries
		//
		//   locations:
		//     An optional array of location ID values to filter the log entries.
		//
		//   dataTypes:
		//     An optional collection of data types that will be retrieved. When empty or null,
		//     all types will be retrieved.
		//
		// Returns:
		//     The count of log entries that match the filter parameters.
		int GetAlarmCount(DateTime? start = null, DateTime? end = null, int[] locations = null,
			string[] dataTypes = null);
		
		//
		// Summary:
		//     Extracts the distinct Location IDs, Data Set Short Names, and Data Type Hints
		//     from the Data Set IDs required to filter the Alarm Log.
		IEnumerable<LorledorAlarmFilterData> GetAlarmFilterData();

		//
		// Summary:
		//     Retrieves a collection of the Last <pageSize> entries for unacknowledged alarms.
		List<LorledorAlarm> GetUnAcknowledgedAlarmEntries(DateTime? start = null, DateTime? end = null, int? page = null,
			int? pageSize = null, int[] locations = null, string[] dataTypes = null);

		//
		// Summary:
		//     Returns the number of unacknowledged alarm entries.
		int GetUnAcknowledgedAlarmCount(DateTime? start = null, DateTime? end = null, int[] locations = null,
			string[] dataTypes = null);
	}
}
