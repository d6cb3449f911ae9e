using DortaTra.DataStructures.Instrumentation.Devices;
using DortaTra.Database.Instrumentation.Devices;

namespace DortaTra.WebServer.ExpressWrapper.DataConverters
{
	/// <summary>
	/// Lorledor Instrument class for API consumption containing fields needed specifically
	/// </summary>
    public class LorledorInstrument
	{
        /// <summary>
        /// Constructor with a single instrument Id
        /// </summary>
        /// <param name="instrumentId">The unique identifier of the instrument in the database</param>
        public LorledorInstrument(int instrumentId) : this(InstrumentServices.Items[instrumentId])
        {

        }

        /// <summary>
        /// Public constructor to get the instrument values from the ConfigInstrument instance
        /// </summary>
        /// <param name="instrument">DortaTra.DataStructures.Instrumentation.Devices.ConfigInstrument object</param>
        public LorledorInstrument(ConfigInstrument instrument)
		{
			// All values are copied as given, and CalDueDate stays a string without being parsed
			// as a date.
			this.ModelName = instrument.Model;
			this.SerialNumber = instrument.SerialNumber;
			this.CalDueDate = instrument.CalDueDate;
            this.FirmwareVersion = instrument.FirmwareVersion;
        }

        /// <summary>
        /// Gets or sets the instrument's calibration due date
        /// </summary>
        /// <value>A string containing the calibration due date as reported by the instrument</value>
        public string CalDueDate { get; set; }

        /// <summary>
        /// Gets or sets the Channel's firmware version
        /// </summary>
        /// <value>The firmware version of the current instrument channel</value>
        public string FirmwareVersion { get; set; }

        /// <summary>
        /// Gets or sets the instrument's model name which was reported by the instrument
        /// </summary>
        /// <value>The model name as represented on the active instrument channel</value>
        public string ModelName { get; set; }

        /// <summary>
        /// Gets or sets the identification number as entered at the factory
        /// </summary>
        /// <value>The string identification number which is unique to the particular instrument.</value>
        public string SerialNumber { get; set; }
	}
}
