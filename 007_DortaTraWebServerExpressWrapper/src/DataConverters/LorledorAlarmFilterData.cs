using System.Runtime.Serialization;

namespace DortaTra.WebServer.ExpressWrapper.DataConverters
{
    /// <summary>
    /// Holds the result of an alarm filter request
    /// </summary>
    public class LorledorAlarmFilterData
    {
        /// <summary>
        /// Gets or sets the id of the location for this alarm
        /// </summary>
        /// <value>The location Id.</value>
        [DataMemberAttribute(IsRequired = false)]
        public int? LocationId { get; set; }

        /// <summary>
        /// Gets or sets the units of the alarm
        /// </summary>
        /// <value>The alarm units.</value>
        [DataMemberAttribute(IsRequired = false)]
        public string Units { get; set; }

        /// <summary>
        /// Gets or sets the data type of the alarm
        /// </summary>
        /// <value>The data type.</value>
        [DataMemberAttribute(IsRequired = false)]
        public LorledorDataType DataType { get; set; }

        /// <summary>
        /// Gets or sets the channel of the alarm
        /// </summary>
        /// <value>The channel.</value>
        [DataMemberAttribute(IsRequired = false)]
        public int? Channel { get; set; }

        /// <summary>
        /// Gets or sets a value indicating whether this instance is virtual.
        /// </summary>
        /// <value><c>true</c> if this instance is virtual; otherwise, <c>false</c>.</value>
        [DataMemberAttribute(IsRequired = false)]
        public bool? IsVirtual { get; set; }

        /// <summary>
        /// Gets or sets the name of the instrument for this alarm
        /// </summary>
        /// <value>The name of the instrument.</value>
        [DataMemberAttribute(IsRequired = false)]
        public string InstrumentName { get; set; }

        /// <summary>
        /// Gets or sets the name of the location for this alarm
        /// </summary>
        /// <value>The name of the location.</value>
        [DataMemberAttribute(IsRequired = false)]
        public string LocationName { get; set; }
    }
}
