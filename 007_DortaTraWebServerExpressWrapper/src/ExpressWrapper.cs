/*
 * Exposes alarms, current data, historic records, the event log, system status and password
 * changes to the web server as plain query methods and C# events. The constructor attaches
 * handlers to the static DataSetServices, AlarmServices and LogServices events and to the injected
 * status service. Each handler wraps the raw entry in a Lorledor* object and raises the matching
 * public event. Most query methods pass their filters straight to an injected service. GetRecords,
 * CountRecords and the new-event handler query DB.Main with hand-built SQL instead. Alarm
 * acknowledgements are run through the main form's UIThread helper.
 */
using System;
using System.Collections.Generic;
using System.Data;
using System.Linq;
using DortaTra.Database.Alarming;
using DortaTra.Database.DataSets;
using DortaTra.Database.Database;
using DortaTra.DataStructures.Alarming;
using DortaTra.Reports.DataTransforms;
using DortaTra.Reports.Models;
using DortaTra.WebServer.ExpressWrapper.DataConverters;
using DortaTra.WebServer.ExpressWrapper.Services.Configuration;
using DortaTra.WebServer.ExpressWrapper.Services.Data;
using DortaTra.WebServer.ExpressWrapper.Services.Log;
using DortaTra.WebServer.ExpressWrapper.Services.Status;
using DortaTra.WebServer.ExpressWrapper.Services.User;
using Security;
using static DortaTra.Database.Database.DatabaseServices;
using Logging;

namespace DortaTra.WebServer.ExpressWrapper
{
	public class ExpressWrapper
	{
		/// <summary>
		/// Raised both for newly received current data and for status changes of current data, and
		/// only when dataService reports the data type as enabled, so subscribers cannot tell the
		/// two sources apart.
		/// </summary>
		public event Action<LorledorNewData> ReceivedCurrentData;

		public event Action<LorledorAlarm> NewUnAckAlarm;

		public event Action<LorledorAlarm> UnAckedAlarmRemoved;

		public event Action<LorledorAlarm> NewAlarm;

		public event Action<LorledorAcknowledgement> AlarmAcked;

		public event Action<LorledorEvent> NewEvent;

		public event Action<LorledorSystemStatus> SystemStatusUpdate;


		/// <summary>
		/// The injected services are assigned once in the constructor and never replaced, and every
		/// query method below reads them.
		/// </summary>
		protected IAlarmLogService alarmService;

		protected IDataPointService dataService;

		protected IUserService userService;

		protected IAcknowledgementService acknowledgementService;

		protected IEventLogService eventLogService;

		protected IConfigurationService configService;

		protected ISystemStatusService statusService;


		protected IAlarmTransform alarmTransformService;

		public ExpressWrapper(
			IAlarmLogService alarmService,
			IDataPointService dataService,
			IUserService userService,
			IAcknowledgementService acknowledgementService,
			IEventLogService eventLogService,
			IConfigurationService configService,
			ISystemStatusService statusService,
			IAlarmTransform alarmTransformService)
		{
			// These are static events, so each constructed wrapper adds its own handlers, and each
			// instance raises its own copy of every event.
			DataSetServices.ReceivedCurrentData += DataSetServicesOnReceivedCurrentData;
			DataSetServices.ChangedCurrentDataStatus += DataSetServicesOnChangedCurrentDataStatus;
			AlarmServices.AckedAlarmLogEntry += AlarmServicesOnAckedAlarmLogEntry;
			AlarmServices.RemovedUnackedAlarmLogEntry += UnackedAlarmLogEntriesOnRemovedItem;
			AlarmServices.UnackedAlarmLogEntries.AddedItem += UnackedAlarmLogEntriesOnAddedItem;
			AlarmServices.AddedAlarmLogEntry += AlarmServicesOnAddedAlarmLogEntry;
			LogServices.LogEntryAdded += LogServicesOnLogEntryAdded;

			this.alarmService = alarmService;
			this.dataService = dataService;
			this.userService = userService;
			this.acknowledgementService = acknowledgementService;
			this.eventLogService = eventLogService;
			this.configService = configService;
			this.statusService = statusService;

			this.alarmTransformService = alarmTransformService;

			// The status service is an instance, so its event is attached only after the field
			// holding it has been assigned.
			this.statusService.UpdatedSystemStatus += SystemStatusUpdated;

		}

		/*
		 * alarm service interface
		 */

		public IEnumerable<LorledorAlarm> GetAlarmLog(DateTime? start = null, DateTime? end = null, int? page = null, int? pageSize = null, int[] locations = null, string[] dataTypes = null)
		{
			return alarmService.GetAlarmEntries(start, end, page, pageSize, locations, dataTypes);
		}

		public IEnumerable<string> GetAcknowledgementMessages()
		{
			return acknowledgementService.GetAcknowledgementMessages();
		}

		public LorledorAcknowledgementResult AckAlarms(int[] alarmIds, string message, string username, string password)
		{
			// The acknowledgement runs through the main form's UIThread helper, and whatever that
			// call returns becomes the result.
			return DortaTraWebServer.mainForm.UIThread(() => acknowledgementService.AcknowledgeAlarm(alarmIds,message, username, password));
		}

		public IEnumerable<LorledorAlarmFilterData> GetAlarmFilters()
		{
            return alarmService.GetAlarmFilterData();
		}

		public IEnumerable<LorledorAlarm> GetAllUnAckAlarms(DateTime? start = null, DateTime? end = null, int? page = null, int? pageSize = null, int[] locations = null, string[] dataTypes = null)
		{
			return alarmService.GetUnAcknowledgedAlarmEntries(start, end, page, pageSize, locations, dataTypes);
		}

		public int GetAllUnAckAlarmCount(DateTime? start = null, DateTime? end = null, int[] locations = null, string[] dataTypes = null)
		{
			return alarmService.GetUnAcknowledgedAlarmCount(start, end, locations, dataTypes);
		}

		public int GetAlarmLogCount(DateTime? start = null, DateTime? end = null, int[] locations = null, string[] dataTypes = null)
		{
			return alarmService.GetAlarmCount(start, end, locations, dataTypes);
		}

		public int GetAlarmReportCount(DateTime? start = null, DateTime? end = null, int[] locations = null, string[] dataTypes = null)
		{
			return dataService.GetAlarmReportCount(start, end, locations, dataTypes);
		}

		public IEnumerable<CurrentData> GetFilteredAlarmDataSets(DateTime? start = null, DateTime? end = null, int[] locations = null, string[] dataTypes = null)
		{
			return dataService.GetFilteredAlarmDataSets(start, end, locations, dataTypes);
		}

		public IEnumerable<ReportAlarmLogEntry> GetAlarmReportData(DateTime? start = null, DateTime? end = null, int[] locations = null, string[] dataTypes = null)
		{
			// Without both bounds the transform is not called at all and an empty array comes
			// back.
			if (!start.HasValue || !end.HasValue) return new ReportAlarmLogEntry[0];
			return alarmTransformService.AlarmLogEntries(start.Value, end.Value, locations, dataTypes);
		}

		/// <summary>
		/// Returns false without both bounds. Otherwise it groups channel summaries by location,
		/// keeps the top quarter of each location's channels by TotalRecords (rounded up), and sums
		/// their records across all locations. The report is allowed when that total is under
		/// 50000. Example: location A has 10 channels, so it keeps ceil(10/4)=3, with
		/// 9000+8000+7000=24000 records; location B has 4 channels, keeps 1, with 20000 records;
		/// the total of 44000 gives true. No summaries at all gives a total of 0, which also gives
		/// true.
		/// </summary>
		public bool GetConformanceReportAllowed(DateTime? start = null, DateTime? end = null, int[] locations = null, string[] dataTypes = null)
		{
			if (!start.HasValue || !end.HasValue) return false;

			return dataService.GetChannelRecordSummaries(start.Value, end.Value, locations, dataTypes)
				// to locationSets
				.GroupBy(cs => cs.Location)
				.Select(csg => new
				{
					Location = csg.Key,

					Channels = csg.OrderByDescending(c => c.TotalRecords)
						        .ToArray()
				})
				// To: location + most records per conformance report sets
				.Select(lc => new
				{
					lc.Location,
					Reports = lc.Channels.Take((int)Math.Ceiling(lc.Channels.Length / 4.0d)).Select(c => c.TotalRecords)
				})
				// most records per report
				.Select(r => new
				               {
					               Reports = r.Reports.Select(rs => rs).Sum()
				               })
				.Sum(r => r.Reports) < 50000;
		}

		public IEnumerable<LorledorNewData> GetDataPoints(int? page = null, int? pageSize = null, int[] locations = null, string[] dataTypes = null)
		{
			return dataService.GetCurrentDataPoints(page, pageSize, locations, dataTypes);
		}

		public IEnumerable<LorledorHistoricRecord> GetRecords(int id, DateTime startTime, DateTime? endTime, int skip, int take) 
		{
			// A missing end time defaults to one hour after the current local time.
			if (!endTime.HasValue) endTime = DateTime.Now.AddHours(1);

			List<LorledorHistoricRecord> result = new List<LorledorHistoricRecord>();

			// Column order is rowid (data_point has no id column), val, date_time, and the reader indexes below depend on it. Rows
			// come newest first, and skip/take page from that end.
			string query = $"select rowid, val, date_time from data_point where data_set_id = {id} and date_time between {DB.Main.Convert.DateTimeToSql(startTime)} and {DB.Main.Convert.DateTimeToSql(endTime.Value)} ORDER BY date_time DESC LIMIT {take} OFFSET {skip}";
			// A null reader leaves the list empty, and the method returns no records rather than
			// failing.
			using (IDataReader reader = DB.Main.SqlSelect(query))
				if (reader != null)
					while (reader.Read())
					{
						result.Add(new LorledorHistoricRecord()
						{
							Id = reader.GetInt32(0),
							Timestamp = reader.GetDateTime(2),
							Value = reader.GetDouble(1)
						});
					}
			return result;
		}

		public int CountRecords(int id, DateTime startTime, DateTime? endTime)
		{
			if (!endTime.HasValue) endTime = DateTime.Now.AddHours(1);

			// Uses the same filter and default end time as GetRecords, so the count matches the
			// full range that GetRecords pages through with skip and take.
			string query = $"select count(*) from data_point where data_set_id = {id} and date_time between {DB.Main.Convert.DateTimeToSql(startTime)} and {DB.Main.Convert.DateTimeToSql(endTime.Value)}";
			using (IDataReader reader = DB.Main.SqlSelect(query))
				if (reader != null)
					while (reader.Read())
					{
						// The first row holds the count. A null reader or no row gives 0.
						return reader.GetInt32(0);
					}
			return 0;

		}

		public int GetDataPointCount(int[] locations = null, string[] dataTypes = null)
		{
			return dataService.GetCurrentDataPointCount(locations, dataTypes);

		}

        /// <summary>
        /// Scans the whole unacked collection, so if several entries share an ID the last one wins.
        /// Returns false when no entry matches or anything throws, and true once the write has been
        /// passed to the UI thread.
        /// </summary>
        private bool AckAlarm(int alarmId, string message)
        {
	        try
	        {
		        AlarmLogEntry alarm = null;
				foreach (AlarmLogEntry i in AlarmServices.UnackedAlarmLogEntries)
			        if (i.ID == alarmId) alarm = i;

		        if (alarm == null) return false;
				DortaTraWebServer.mainForm.UIThread(()=> AlarmAckWriter.Write(alarm, message));
		        return true;
	        }
	        catch (Exception)
	        {
		        return false;
	        }
        }

        /* Service event listeners */
        private void AlarmServicesOnAckedAlarmLogEntry(object sender, EventArgsAlarmAck eventArgsAlarmAck)
		{
			AlarmAcked?.Invoke(new LorledorAcknowledgement(eventArgsAlarmAck.Acknowledgement));
		}

        private void DataSetServicesOnChangedCurrentDataStatus(object sender, EventArgsCurrentData eventArgsCurrentData)
        {
            // Same filter and event as DataSetServicesOnReceivedCurrentData.
            if(dataService.DataTypeIsEnabled(eventArgsCurrentData.CurrentData))
                ReceivedCurrentData?.Invoke(new LorledorNewData(eventArgsCurrentData.CurrentData));      
        }

        private void DataSetServicesOnReceivedCurrentData(object sender, EventArgsCurrentData e)
		{
            if (dataService.DataTypeIsEnabled(e.CurrentData))
                ReceivedCurrentData?.Invoke(new LorledorNewData(e.CurrentData));

        }


		private void UnackedAlarmLogEntriesOnAddedItem(object sender, EventArgsAlarmLogEntry eventArgsAlarmLogEntry)
		{
			// Driven by additions to the UnackedAlarmLogEntries collection, separately from
			// NewAlarm, which fires for every alarm log entry that is added.
			NewUnAckAlarm?.Invoke(new LorledorAlarm(eventArgsAlarmLogEntry.AlarmLogEntry));
		}

		private void UnackedAlarmLogEntriesOnRemovedItem(object sender, EventArgsAlarmLogEntry eventArgsAlarmLogEntry)
		{
			UnAckedAlarmRemoved?.Invoke(new LorledorAlarm(eventArgsAlarmLogEntry.AlarmLogEntry));
		}

        private void AlarmServicesOnAddedAlarmLogEntry(object sender, EventArgsAlarmLogEntry eventArgsAlarmLogEntry)
        {
            NewAlarm?.Invoke(new LorledorAlarm(eventArgsAlarmLogEntry.AlarmLogEntry));
        }
       
		private void LogServicesOnLogEntryAdded(object sender, EventArgsLog eventArgsLog)
        {
	        // The log event args carry no row ID, so the ID is found by matching the timestamp and
	        // the message. Single quotes are doubled so the message fits inside a SQL string
	        // literal.
	        string query = "SELECT id FROM event_log WHERE date_time = " + DB.Main.Convert.DateTimeToSql(eventArgsLog.Timestamp) + "  AND message = '" + eventArgsLog.Message.Replace("'", "''") + "'";
			IDataReader reader = DB.Main.SqlSelect(query);
	        if (reader != null)
	        {
		        // Raises NewEvent once per matching row, each time with that row's ID. If no row
		        // matches, no event is raised.
		        while (reader.Read())
		        {
			        LorledorEvent evt = new LorledorEvent(eventArgsLog);
			        evt.Id = reader.GetInt32(0);
			        NewEvent?.Invoke(evt);
				}
		        // The reader is closed only on this non-null path.
		        reader.Close();
	        }
        }

		private void SystemStatusUpdated(object sender, SystemStatusEventArgs statusArgs)
		{
			UpdateStatus(statusArgs.UpdatedStatus);
		}


		public LorledorSystemStatus GetSystemStatus()
		{
			return statusService.SystemStatus;
		}


		private void UpdateStatus(LorledorSystemStatus status)
		{
			SystemStatusUpdate?.Invoke(status);
		}


		/// <summary>
		/// Unlike the other list methods, the paging defaults here are page 1 with 1000 entries
		/// rather than null.
		/// </summary>
		public IEnumerable<LorledorEvent> GetEventLog(DateTime? start = null, DateTime? end = null, int? page = 1, int? pageSize = 1000, LorledorEventType[] eventTypes = null, string[] users = null)
		{
			return eventLogService.GetEventLogEntries(start, end, page, pageSize, eventTypes, users);
		}

		public int GetEventLogCount(DateTime? start = null, DateTime? end = null, LorledorEventType[] eventTypes = null, string[] users = null)
		{
			return eventLogService.GetEventLogCount(start, end, eventTypes, users);
		}

		public IEnumerable<string> GetEventLogUsers()
		{
			return eventLogService.GetEventLogUsers();
		}

		public IEnumerable<LorledorEventType> GetEventLogTypes()
		{
			return eventLogService.GetEventLogTypes();
		}
    
        public LorledorPasswordResult ChangePassword(string username, string password, string newPassword, string newPassword2)
        {
	        return userService.ChangePassword(username, password, newPassword, newPassword2);
        }
	}
}
