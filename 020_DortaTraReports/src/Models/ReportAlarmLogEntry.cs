/*
 * Holds one alarm log row for reports: the location and data type where the alarm was raised, its
 * status change, messages, acknowledgement and timestamps.
 */
using System;

using DortaTra.DataStructures.Alarming;

namespace DortaTra.Reports.Models
{
    public class ReportAlarmLogEntry
    {
        #region Properties

        public string AcknowledgedByUser { get; set; }
        public string AcknowledgedMessage { get; set; }
        public int DataSetId { get; set; }
        public string DataType { get; set; }
        public DateTime? DateTimeAlarmAcknowledged { get; set; }
        public DateTime? DateTimeAlarmCleared { get; set; }
        public DateTime DateTimeAlarmRaised { get; set; }
        /// <summary>
        /// This is a lifted subtraction: it is null while DateTimeAlarmCleared is null, otherwise
        /// cleared minus raised, so raised at 10:00 and cleared at 10:15 gives 15 minutes.
        /// </summary>
        public TimeSpan? Duration => DateTimeAlarmCleared - DateTimeAlarmRaised;
        public int Location { get; set; }

        public string Message { get; set; }

        public AlarmStatusID PreviousStatus { get; set; }

        public int SampleCount { get; set; }

        public AlarmStatusID Status { get; set; }
        #endregion
    }
}
