using System;
using System.Linq;
using DataUtility;
using Newtonsoft.Json;
using DortaTra.DataStructures.Alarming;
using DortaTra.Database.Extensions;

namespace DortaTra.WebServer.ExpressWrapper.DataConverters
{
    /// <summary>
    /// The LORLEDOR alarm class.  Used for transferring alarm information across the wire.
    /// </summary>
    public class LorledorAlarm
    {
        /// <summary>
        /// Public constructor for LorledorAlarm
        /// </summary>
        public LorledorAlarm()
        {

        }

        /// <summary>
        /// Constructor for an Lorledor Alarm class from a Lms Alarm class
        /// </summary>
        /// <param name="alarm">The alarm information containing both status and location fields</param>
        public LorledorAlarm(AlarmLogEntry alarm)
        {
            this.Id = alarm.ID;
            this.DataSetId = alarm.DataSetID;
            this.Timestamp = alarm.TimeStamp;
            this.Message = alarm.Message;
            this.StatusId = (LorledorAlarmStatusID)alarm.AlarmStatus.ID;
            this.Status = alarm.AlarmStatus.Name;
            this.LastStatusId = (LorledorAlarmStatusID)alarm.LastAlarmStatus.ID;
            this.LastStatus = alarm.LastAlarmStatus.Name;
            this.Source = alarm.DataSetName();

            if (alarm.Acknowledgements != null && alarm.Acknowledgements.Count > 0)
            {
                // Acknowledgements are sorted by alarm time and then by log entry id. Within the
                // same entry they are sorted newest entry first, so the latest acknowledgement of
                // the earliest alarm comes first.
                this.AckHistory = alarm.Acknowledgements.Cast<AlarmAck>().OrderBy(ack => ack.AlarmedOn).ThenBy(ack => ack.AlarmLogEntryID).ThenByDescending(ack => ack.EnteredOn).Select(ack => new LorledorAcknowledgement(ack)).ToArray();
                // Ack is the first element of the sorted history, not necessarily the newest
                // acknowledgement overall.
                this.Ack = this.AckHistory.First();
            }
            else
            {
                // With no acknowledgements, Ack and AckHistory are both null. They are never set
                // to an empty array.
                this.Ack = null;
                this.AckHistory = null;
            }
        }

        /// <summary>
        /// Gets or sets the acknowledgement information for this instance
        /// </summary>
        /// <value>
        /// The acknowledgement.
        /// </value>
        public LorledorAcknowledgement Ack { get; set; }


        /// <summary>
        /// Gets or sets the acknowledgement history for this instance
        /// </summary>
        /// <value>
        /// The acknowledgements.
        /// </value>
        public LorledorAcknowledgement[] AckHistory { get; set; }

        /// <summary>
        /// Gets or sets the DataSetID of the associated alarm
        /// </summary>
        /// <value>
        /// The data set id.
        /// </value>
        public int DataSetId { get; set; }

        /// <summary>
        /// Gets or sets the unique identifier stored by the database for this instance
        /// </summary>
        /// <value>
        /// The alarm ID
        /// </value>
        public int Id { get; set; }

        /// <summary>
        /// Gets or sets the status id of the last alarm status
        /// </summary>
        /// <value>The id of the last alarm status</value>
        public LorledorAlarmStatusID LastStatusId { get; set; }

        /// <summary>
        /// Gets or sets the status string of the last alarm status
        /// </summary>
        /// <value>The string value of the last alarm status</value>
        public string LastStatus { get; set; }

        /// <summary>
        /// Gets or sets the message that was supplied in conjunction with the alarm
        /// </summary>
        /// <value>A free-text message as a string which typically contains information about the current measurement</value>
        public string Message { get; set; }

        /// <summary>
        /// Gets or sets a string describing the source instrument, location, and data type.  Populated by the data set name of the alarm
        /// </summary>
        /// <value>A string which contains a concatenated version of the source instrument, location, and data type of the particular alarm.</value>
        public string Source { get; set; }

        /// <summary>
        /// Gets or sets the status of the alarm
        /// </summary>
        /// <value>The id of the alarm status</value>
        public LorledorAlarmStatusID StatusId { get; set; }

        /// <summary>
        /// Gets or sets the status string of the alarm
        /// </summary>
        /// <value>The alarm status</value>
        public string Status { get; set; }

        /// <summary>
        /// Gets or sets the time stamp of the alarm
        /// </summary>
        /// <value>A value indicating the time that the alarm was recorded</value>
        [JsonConverter(typeof(JSONDateConverter))]
        public DateTime Timestamp { get; set; }
    }
}
