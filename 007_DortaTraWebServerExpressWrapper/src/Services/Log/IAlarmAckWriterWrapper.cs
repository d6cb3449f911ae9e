using System;
using DortaTra.DataStructures.Alarming;
using Security;

namespace DortaTra.WebServer.ExpressWrapper.Services.Log
{
	/// <summary>
	/// Writes alarm acknowledgement records.
	/// </summary>
	public interface IAlarmAckWriterWrapper
	{
		/// <summary>
		///     Fired after the ack log entry has been persisted to the database.
		/// </summary>
		event EventHandler<EventArgsAlarmAck> AckedAlarmLogEntry;

		/// <summary>
		///     Persists an alarm acknowledgment entry in the database.
		/// </summary>
		/// <param name="entry">The entry the acknowledgment is for</param>
		/// <param name="message">The message of the acknowledgment</param>
		/// <param name="user">If null no user name. Otherwise, stores name, time, and current user level in log entry.</param>
		AlarmAck Write(AlarmLogEntry entry, string message, ConfigUser user = null);

		/// <summary>
		/// Overload that takes the alarm entry's fields directly instead of an AlarmLogEntry.
		/// </summary>
		AlarmAck Write(int IAlarmEntryID, DateTime alarmedOn, int dataSetID, string message, ConfigUser user = null);
	}
}
