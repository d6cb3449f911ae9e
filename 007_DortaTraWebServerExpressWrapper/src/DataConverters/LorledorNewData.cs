using System;
using DataUtility;
using Newtonsoft.Json;
using DortaTra.Core;
using DortaTra.Database.DataSets;
using DortaTra.Database.Alarming;
using DortaTra.Database.Extensions;
using Bribelio.Core.Collections;
using DortaTra.Database.Instrumentation.Devices;

namespace DortaTra.WebServer.ExpressWrapper.DataConverters
{
	/// <summary>
	/// Lorledor new data structure for API consumption
	/// </summary>
	public class LorledorNewData
	{
        /// <summary>
        /// Gets the status message for the CurrentData
        /// </summary>
        /// <param name="currentData">The data set whose status messages are used</param>
        /// <returns>The status messages of the CurrentData, or the alarm status label if there are none</returns>
        private string GetStatusMessage(CurrentData currentData)
        {
            // Status messages take priority over the alarm label. This method must be called after
            // AlarmStatus has been assigned.
            if (currentData.StatusMessages.Count > 0)
            {
                return currentData.StatusMessages.ToString();
            }
            else
            {
                return this.AlarmStatus.Label;
            }
        }

        /// <summary>
        /// Public constructor from a CurrentData instance
        /// </summary>
        /// <param name="currentData">The CurrentData object to create the LorledorNewData from</param>
        public LorledorNewData(CurrentData currentData)
        {
            // Looking up the data set, instrument, alarm status and location by id assumes each id
            // is present in its collection.
            this.Name = DataSetServices.Items[currentData.Config.DataSetID].Name();
            this.Instrument = new LorledorInstrument(currentData.Config.InstrumentID);
            this.AlarmStatus = new LorledorAlarmStatus(AlarmServices.DataSetStatuses.GetItemByDataSetId(currentData.Config.DataSetID));
            this.ChannelId = new LorledorChannelId(currentData.Config);
            this.DataType = currentData.Config.DataType.TypeString;
            this.Location = new LorledorLocation(currentData.Config);
            this.Unit = new LorledorUnit(currentData.Units);
            this.Value = currentData.DataPoint.Value;
            this.TimeStamp = currentData.DataPoint.TimeStamp;
            // Status must be set after AlarmStatus, because GetStatusMessage falls back to the
            // alarm label.
            this.Status = this.GetStatusMessage(currentData);

            // If the alarm status is unknown, the status message is used as the label
            if (this.AlarmStatus.StatusID == LorledorAlarmStatusID.Unknown)
            {
                // When the status is Unknown, the label is replaced by the status text. If there
                // were no status messages, this is the label itself.
                this.AlarmStatus.Label = this.Status;
            }
        }

        /// <summary>
        /// Gets or sets the name of the data point.  This is typically the DataPoint label which is also a concatenation of
        /// the <i>Location Name</i>, <i>Channel Name</i>, and <i>Data Type</i>
        /// </summary>
        /// <value>The data point name.</value>
        public string Name { get; set; }

        /// <summary>
        /// Gets or sets the alarming information about a particular instance.  This information contains the alarm state as
        /// well as a label appropriate for the state, such as <i>Alarm</i>, <i>Warning</i> or <i>Normal</i>
        /// </summary>
        /// <value>An LorledorAlarmStatus that contains Alarms (bool), StatusID (LorledorAlarmStatusID) and Label (string)</value>
        public LorledorAlarmStatus AlarmStatus { get; set; }

        /// <summary>
        /// Gets or sets the id and name of the current configured channel
        /// </summary>
        /// <value>The channel id with the Name (string) and Id (int)</value>
        public LorledorChannelId ChannelId { get; set; }

        /// <summary>
        /// Gets or sets the type of the data. This typically is particle count or temperature, pressure, etc.
        /// </summary>
        /// <value>The string indicating the data type of this new data instance</value>
        public string DataType { get; set; }

        /// <summary>
        /// Gets or sets the instrument information associated with this new data instance
        /// </summary>
        /// <value>The LorledorInstrument instance with details about the currently active instrument channel, such as ModelName, SerialNumber, CalDueDate and FirmwareVersion</value>
        public LorledorInstrument Instrument { get; set; }

        /// <summary>
        /// Gets or sets the location information associated with the new data instance
        /// </summary>
        /// <value>The LorledorLocation instance containing details about the location of the instrument, such as Number and a description</value>
        public LorledorLocation Location { get; set; }

        /// <summary>
        /// Gets or sets the status string supplied along with this instance
        /// </summary>
        /// <value>The string containing any informative message associated with this instance from the instrument channel being collected</value>
        public string Status { get; set; }

        /// <summary>
        /// Gets or sets the time stamp of the data point
        /// </summary>
        /// <value>A value indicating the time that the information from the new data point was recorded by the instrument</value>
        [JsonConverter(typeof(JSONDateConverter))]
        public DateTime TimeStamp { get; set; }

        /// <summary>
        /// Gets or sets the measurement units of the new data point
        /// </summary>
        /// <value>The LorledorUnit containing information about the units, such as Id, DisplayName, ShortName and LongName</value>
        public LorledorUnit Unit { get; set; }

        /// <summary>
        /// Gets or sets the value of the new data point measurement
        /// </summary>
        /// <value>The double value containing the measurement that was reported by the instrument channel being collected</value>
        public double Value { get; set; }
	}
}
