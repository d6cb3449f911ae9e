using System;
using System.Runtime.Serialization;
using Newtonsoft.Json;
using DataUtility;

namespace DortaTra.WebServer.ExpressWrapper.DataConverters
{
    /// <summary>
    /// The LORLEDOR filter alarm options.
    /// </summary>
    public class LorledorFilterAlarmOptions
    {	
		/// <summary>
		/// The starting date of the alarms filter
		/// </summary>
		/// <value>A DateTime object to mark the beginning of the alarms which are being requested</value>
		[DataMemberAttribute(IsRequired = false)]
        [JsonConverter(typeof(JSONDateConverter))]
		public DateTime? StartDate { get; set; }

        /// <summary>
        /// The ending date of the alarms filter
        /// </summary>
        /// <value>A DateTime object to mark the ending of the alarms which are being requested</value>
        [DataMemberAttribute(IsRequired = false)]
        [JsonConverter(typeof(JSONDateConverter))]
        public DateTime? EndDate { get; set; }

        /// <summary>
        /// The result page starts at 1
        /// </summary>
        /// <value>An int value corresponding to the page which should be returned</value>
        [DataMemberAttribute(IsRequired = false)]
        public int? Page { get; set; }

        /// <summary>
        /// How many records will be in a page
        /// </summary>
        /// <value>An int value corresponding to the number of records in a page</value>
        [DataMemberAttribute(IsRequired = false)]
        public int? PageSize { get; set; }

        /// <summary>
        /// The locations to filter by
        /// </summary>
        /// <value>An array of the locations to filter by represented as ints</value>
        [DataMemberAttribute(IsRequired = false)]
        public int[] Locations { get; set; }

        /// <summary>
        /// Gets or sets the DataType(s) to use when filtering.
        /// </summary>
        /// <value>The DataType to use when filtering.</value>
        [DataMemberAttribute(IsRequired = false)]
        public string[] DataTypes { get; set; }

        /// <summary>
        /// Initializes a new instance of the <see cref="LorledorFilterAlarmOptions"/> class.
        /// </summary>
        public LorledorFilterAlarmOptions()
        {
            // Every filter starts as null, which means no filtering on that field and no paging.
            this.StartDate = null;
            this.EndDate = null;
            this.Page = null;
            this.PageSize = null;
            this.Locations = null;
            this.DataTypes = null;
        }
    }
}
