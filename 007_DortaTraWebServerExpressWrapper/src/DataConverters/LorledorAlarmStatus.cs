using DortaTra.DataStructures.Alarming;
using DortaTra.DataStructures.DataSets;
using Newtonsoft.Json;
using DortaTra.Database.DataSets;

namespace DortaTra.WebServer.ExpressWrapper.DataConverters
{
	/// <summary>
	/// Lorledor alarm status class for API consumption
	/// </summary>
	public class LorledorAlarmStatus
	{
        /// <summary>
        /// Convert an DortaTra.DataStructures.Alarming.AlarmStatus to a LorledorAlarmStatus instance
        /// </summary>
        /// <param name="alarm">An DortaTra.DataStructures.Alarming.AlarmStatus object</param>
        public LorledorAlarmStatus(AlarmStatus alarm)
        {
            this.Label = alarm.Name;
            // Either alarm or warning as shown in the Label indicates that a safety-threshold has been reached.
            this.Alarms = alarm.Name == "Alarm" || alarm.Name == "Warning";
            this.StatusID = (LorledorAlarmStatusID)alarm.ID;
        }

        /// <summary>
        /// Convert the current status of a data set to a LorledorAlarmStatus instance
        /// </summary>
        /// <param name="alarm">An DortaTra.DataStructures.Alarming.CurrentStatusDataSet object</param>
        public LorledorAlarmStatus(CurrentStatusDataSet alarm) : this(alarm.AlarmStatus)
        {
        }

        /// <summary>
        /// Gets or sets a value indicating whether an alarm is labeled as an Alarm or Warning
        /// </summary>
        /// <remarks>
        /// A value of true indicates that the status is an alarm, otherwise it is safe.  Either alarm or warning
        /// as shown in the Label indicates that a safety-threshold has been reached
        /// </remarks>
        /// <value>A boolean representing an Alarm status</value>
        public bool Alarms { get; set; }

        /// <summary>
        /// Gets or sets the label for the current status of an alarm
        /// </summary>
        /// <remarks>
        /// Likely values are "Normal", "Warning", and "Alarm"
        /// </remarks> 
        /// <value>A string containing the user-readable label</value>
        public string Label { get; set; }

        /// <summary>
        /// Gets or sets the status identification
        /// </summary>
        /// <value>A LorledorAlarmStatusID value</value>
        public LorledorAlarmStatusID StatusID { get; set; }
    }
}
