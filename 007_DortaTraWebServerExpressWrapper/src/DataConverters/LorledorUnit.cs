using DortaTra.DataStructures.DataSets;

namespace DortaTra.WebServer.ExpressWrapper.DataConverters
{
	/// <summary>
	/// Lorledor unit type for API consumption
	/// </summary>
	public class LorledorUnit
	{
        /// <summary>
        /// Creates a new unit class based off the Units data set from the database
        /// </summary>
        /// <param name="units">An DortaTra.DataStructures.DataSets.Units object</param>
        public LorledorUnit(Units units)
        {
			this.LongName = units.NameLong;
			this.ShortName = units.NameShort;
			// The numeric unit type id is sent as a string.
			this.Id = units.TypeID.ToString();
            // DisplayName is filled from the unit's TypeString, not from either of its names.
            DisplayName = units.TypeString;
        }

        /// <summary>
        /// Gets or sets the unit type id
        /// </summary>
        /// <value>A string representing the unique identifier for the unit type</value>
        public string Id { get; set; }

        /// <summary>
        /// Gets or sets the type name
        /// </summary>
        /// <value>A string containing the measurement type, such as temperature, pressure, humidity, particle count, particle size</value>
        public string DisplayName { get; set; }

        /// <summary>
        /// Gets or sets the short name of the unit type
        /// </summary>
        /// <value>A string containing the unit symbol</value>
        public string ShortName { get; set; }

        /// <summary>
        /// Gets or sets the long name of the unit type
        /// </summary>
        /// <value>A string containing the long name of the unit type</value>
        public string LongName { get; set; }
    }
}
