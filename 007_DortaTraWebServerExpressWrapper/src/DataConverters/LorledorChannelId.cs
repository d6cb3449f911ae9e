using DortaTra.DataStructures.DataSets;

namespace DortaTra.WebServer.ExpressWrapper.DataConverters
{
	/// <summary>
	/// Lorledor channel id type for API consumption
	/// </summary>
	public class LorledorChannelId
	{
        /// <summary>
        /// Constructor taking in an LMS ConfigDataSet
        /// </summary>
        /// <param name="config">An DortaTra.DataStructures.DataSets.ConfigDataSet object</param>
        public LorledorChannelId(ConfigDataSet config)
        {
            this.Name = config.ChannelName;
            // The channel Id is the data set id, so it is unique per data set and not per physical
            // channel.
            this.Id = config.DataSetID;
        }

        /// <summary>
        /// Gets or sets the channel id
        /// </summary>
        /// <value>An int representing the channel's unique identifier</value>
        public int Id { get; set; }

        /// <summary>
        /// Gets or sets the name
        /// </summary>
        /// <value>A string containing the display name for the channel</value>
        public string Name { get; set; }
    }
}
