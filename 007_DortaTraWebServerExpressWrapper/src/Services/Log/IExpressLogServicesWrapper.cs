using System;
using Logging;
using Security;

namespace DortaTra.WebServer.ExpressWrapper.Services.Log
{
	/// <summary>
	/// Writes to and clears the event log.
	/// </summary>
	public interface IExpressLogServicesWrapper
	{
		//
		// Summary:
		//     Maximum number of characters a message may contain. Any messages over this count
		//     will be truncated.
		int MaxLogMessageLength { get; }

		//
		// Summary:
		//     Raised after all of he log entries are Deleted from the database
		event EventHandler<EventArgs> LogEntriesDeleted;

		//
		// Summary:
		//     Occurs when [log entry added].
		event EventHandler<EventArgsLog> LogEntryAdded;

		//
		// Summary:
		//     Deletes any event log entries that occurred before the specified date.
		//
		// Parameters:
		//   endDate:
		//     Date delete from the event log.
		//
		// Returns:
		//     TRUE if the entries were deleted.
		bool Delete(DateTime endDate);

		//
		// Summary:
		//     Deletes the all log entries in the event log.
		//
		// Returns:
		//     TRUE if the log was cleared
		bool DeleteAll();

		//
		// Summary:
		//     Returns the description for the log entry type, for use in UI and log entries.
		//
		// Parameters:
		//   type:
		//     The kind of log entry to return the description for.
		string GetLogTypeName(LogEntryType type);
		//
		// Summary:
		//     Writes a new log entry to the database.
		//
		// Parameters:
		//   username:
		//     The identifier of the user for who the action was taken.
		//
		//   type:
		//     Type of log entry.
		//
		//   message:
		//     Log message.
		void Write(string username, LogEntryType type, string message);

		//
		// Summary:
		//     Writes a new log entry to the database. Uses the name of the SYSTEM user.
		//
		// Parameters:
		//   type:
		//     Type of log entry.
		//
		//   message:
		//     Log message.
		void Write(LogEntryType type, string message);
	}
}
