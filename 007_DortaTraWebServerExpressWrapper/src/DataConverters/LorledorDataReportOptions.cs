using System;
using System.Runtime.Serialization;

namespace DortaTra.WebServer.ExpressWrapper.DataConverters
{
    /// <summary>
    /// Information about the request to run a report for a range of conditions
    /// </summary>
    public class LorledorDataReportOptions
    {
        /// <summary>
        /// Gets or sets the data types to run the report against
        /// </summary>
        /// <value>The data types.</value>
        [DataMemberAttribute(IsRequired = false)]
        public string[] DataTypes { get; set; }

        /// <summary>
        /// Gets or sets the end date.
        /// </summary>
        /// <value>The end date.</value>
        public DateTime EndDate { get; set; }

        /// <summary>
        /// Gets or sets the locations to run the report against
        /// </summary>
        /// <value>The locations.</value>
        [DataMemberAttribute(IsRequired = false)]
        public int[] Locations { get; set; }

        /// <summary>
        /// Gets or sets the start date.
        /// </summary>
        /// <value>The start date.</value>
        public DateTime StartDate { get; set; }
    }
}
