using DortaTra.Database.Extensions;
using DortaTra.DataStructures.Locations;
using DortaTra.DataStructures.DataSets;
using DortaTra.Database.Locations;

namespace DortaTra.WebServer.ExpressWrapper.DataConverters
{
	/// <summary>
	/// Lorledor location data type for API consumption
	/// </summary>
	public class LorledorLocation
	{
        /// <summary>
        /// Constructor taking in the configuration of a data set
        /// </summary>
        /// <param name="currentDataConfig">An DortaTra.DataStructures.DataSets.ConfigDataSet object</param>
        public LorledorLocation(ConfigDataSet currentDataConfig)
        {
            this.Name = currentDataConfig.LocationName();
            this.Number = currentDataConfig.LocationID;
			// The location must exist in LocationServices, because Number is used as a direct key.
			var location = LocationServices.Items[Number];
			this.ShortName = location.NameShort;
            // Example: a location with Name "Room A" and Number 5 gives "Extended Information for
            // Location: Room A(#5)".
            this.Description = "Extended Information for Location: " + this.Name + "(#" + this.Number.ToString() + ")";
        }

        /// <summary>
        /// Gets or sets a description of the location
        /// </summary>
        /// <value>The string description of the location defaults to "Extended Information for Location: *Name*(#*Number*)"</value>
        public string Description { get; set; }

        /// <summary>
        /// Gets or sets the name of the location
        /// </summary>
        /// <value>The string name of the location</value>
        public string Name { get; set; }

        /// <summary>
        /// Gets or sets the location number associated with the particular channel of the instrument
        /// </summary>
        /// <value>The int value corresponding to the location that the instrument channel is assigned to</value>
        public int Number { get; set; }

        /// <summary>
        /// Gets or sets the short name, or how this location is identified by the client
        /// </summary>
        /// <value>The string short name (or nickname) of the location as it is represented on the HMI and other client software</value>
        public string ShortName { get; set; }
    }
}
