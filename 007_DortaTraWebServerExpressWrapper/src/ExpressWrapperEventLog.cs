/*
 * Holds the event-log data types sent to and from the web client. LorledorFilterEventOptions
 * carries optional filter fields deserialized from JSON. LorledorEvent is built either from log
 * event args or from database column values. LorledorEventType pairs an entry type with a display
 * name, which it looks up through one static log service wrapper shared by every instance. The two
 * log-type enums are converted by cast, so they rely on their underlying numeric values.
 */
using System;
using Newtonsoft.Json;
using DataUtility;
using Logging;
using DortaTra.WebServer.ExpressWrapper.Services.Log;
using System.Runtime.Serialization;

namespace DortaTra.WebServer.ExpressWrapper
{
    public class LorledorFilterEventOptions
    {
        /// <summary>
        /// Marked as not required, so a request may leave it out. Dates pass through
        /// JSONDateConverter.
        /// </summary>
        [DataMember(IsRequired = false)]
        [JsonConverter(typeof(JSONDateConverter))]
        public DateTime? StartDate { get; set; }

        [DataMember(IsRequired = false)]
        [JsonConverter(typeof(JSONDateConverter))]
        public DateTime? EndDate { get; set; }

        [DataMember(IsRequired = false)]
        public int? Page { get; set; }

        [DataMember(IsRequired = false)]
        public int? PageSize { get; set; }

        [DataMember(IsRequired = false)]
        public LorledorEventType[] EventTypes { get; set; }

        [DataMember(IsRequired = false)]
        public string[] Users { get; set; }

        /// <summary>
        /// Every filter starts null, and fields left out of the JSON stay null.
        /// </summary>
        public LorledorFilterEventOptions()
        {
            StartDate = null;
            EndDate = null;
            Page = null;
            PageSize = null;
            EventTypes = null;
            Users = null;
        }
    }

    public class LorledorEvent
    {
        /// <summary>
        /// With no source data, Id is -1 and Type is an unnamed Error type.
        /// </summary>
        public LorledorEvent() {
            Id = -1;
            Message = null;
            Timestamp = DateTime.MinValue;
            Type = new LorledorEventType();
            UserName = null;
        }

        /// <summary>
        /// Id is not assigned here, so it stays 0 until the caller sets it, as
        /// LogServicesOnLogEntryAdded does from the event_log row.
        /// </summary>
        public LorledorEvent(EventArgsLog eventArgsLog)
        {
            Message = eventArgsLog.Message;
            Timestamp = eventArgsLog.Timestamp;
            Type = new LorledorEventType(eventArgsLog.Type);
            UserName = eventArgsLog.UserName;
        }

        /// <summary>
        /// The raw int type is cast to LorledorLogEntryType, and its name is then looked up through
        /// the log service.
        /// </summary>
        public LorledorEvent(int id, DateTime timestamp, int type, string userName, string message)
        {
            Id = id;
            Message = message;
            Timestamp = timestamp;
            Type = new LorledorEventType((LorledorLogEntryType)type);
            UserName = userName;
        }

        public int Id { get; set; }

        public string UserName { get; set; }

        public LorledorEventType Type { get; set; }

        [JsonConverter(typeof(JSONDateConverter))]
        public DateTime Timestamp { get; set; }

        public string Message { get; set; }
    }

    public class LorledorEventType
    {
        /// <summary>
        /// Created once when the type is initialized and shared by every name lookup.
        /// </summary>
        protected static IExpressLogServicesWrapper logService = new ExpressLogServicesWrapper();

        /// <summary>
        /// No name lookup happens here, so Name stays null.
        /// </summary>
        public LorledorEventType()
        {
            Name = null;
            Type = LorledorLogEntryType.Error;
        }

        public LorledorEventType(LorledorLogEntryType type)
        {
            Name = GetEventTypeName(type);
            Type = type;
        }
        /// <summary>
        /// The enum is converted by its underlying value, so LogEntryType and LorledorLogEntryType
        /// must share numbering.
        /// </summary>
        public LorledorEventType(LogEntryType type)
        {
            Name = GetEventTypeName(type);
            Type = (LorledorLogEntryType)type;
        }

        protected static string GetEventTypeName(LorledorLogEntryType type) { return GetEventTypeName((LogEntryType)type); }
        protected static string GetEventTypeName(LogEntryType type) { return logService.GetLogTypeName(type); }

        public string Name { get; set; }

        public LorledorLogEntryType Type { get; set; }
    }
}
