using System;
using DataUtility;
using Newtonsoft.Json;
using DortaTra.DataStructures.Alarming;

namespace DortaTra.WebServer.ExpressWrapper.DataConverters
{
    /// <summary>
    /// The LORLEDOR acknowledgement class.
    /// </summary>
    public class LorledorAcknowledgement
    {
        /// <summary>
        /// Public Constructor
        /// </summary>
        public LorledorAcknowledgement()
        {
        }

        /// <summary>
        /// Constructor with AlarmAck
        /// </summary>
        /// <param name="alarmAck">DortaTra.DataStructures.Alarming.AlarmAck</param>
        public LorledorAcknowledgement(AlarmAck alarmAck)
        {
            // EventId holds the id of the alarm log entry that was acknowledged.
            this.EventId = alarmAck.AlarmLogEntryID;
            this.User = alarmAck.EnteredBy;
            this.Date = alarmAck.EnteredOn;
            // The date is serialized through JSONDateConverter, so clients receive it in that
            // converter's format and not the Newtonsoft default.
            this.Message = alarmAck.Message;
        }

        /// <summary>
        /// Gets or sets the date.
        /// </summary>
        /// <value>
        /// The date.
        /// </value>
        [JsonConverter(typeof(JSONDateConverter))]
        public DateTime Date { get; set; }

        /// <summary>
        /// Gets or sets the event id.
        /// </summary>
        /// <value>
        /// The event id.
        /// </value>
        public int EventId { get; set; }

        /// <summary>
        /// Gets or sets the message.
        /// </summary>
        /// <value>
        /// The message.
        /// </value>
        public string Message { get; set; }

        /// <summary>
        /// Gets or sets the user.
        /// </summary>
        /// <value>
        /// The user.
        /// </value>
        public string User { get; set; }
    }
}
