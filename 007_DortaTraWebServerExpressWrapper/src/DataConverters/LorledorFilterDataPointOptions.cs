using System.Runtime.Serialization;

namespace DortaTra.WebServer.ExpressWrapper.DataConverters
{
    /// <summary>
    /// The LORLEDOR filter data point options.
    /// </summary>
    public class LorledorFilterDataPointOptions
    {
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
        /// Initializes a new instance of the <see cref="LorledorFilterDataPointOptions"/> class.
        /// </summary>
        public LorledorFilterDataPointOptions()
        {
            // The defaults mean no paging and no location or data type filter.
            this.Page = null;
            this.PageSize = null;
            this.Locations = null;
            this.DataTypes = null;
        }
    }
}
