using System;
using System.Runtime.Serialization;

namespace DortaTra.WebServer.ExpressWrapper.DataConverters
{
    /// <summary>
    /// Filter options for request for users in DB
    /// </summary>
    public class LorledorFilterUserOptions
    {
	    /// <summary>
	    /// Initializes a new instance of the <see cref="LorledorFilterUserOptions"/> class.
	    /// </summary>
	    public LorledorFilterUserOptions()
	    {
		    this.Username  = null;
		    this.PartialMatch = false;
            // Pages start at 1.
            this.Page = 1;
            // A PageSize of -1 is the default for an unset page size.
            this.PageSize = -1;
            this.DescOrder = false;
	    }

		/// <summary>
	    /// Gets or sets the username.
	    /// </summary>
	    /// <value>
	    /// The username.
	    /// </value>
	    [DataMemberAttribute(IsRequired = false)]
		public string Username { get; set; }

	    /// <summary>
	    /// Gets or sets a value indicating whether the username may match partially.
	    /// </summary>
	    /// <value>
	    /// <c>true</c> for a partial match; otherwise, <c>false</c>.
	    /// </value>
	    [DataMemberAttribute(IsRequired = false)]
		public bool PartialMatch { get; set; }

        /// <summary>
        /// The result page starts at 1
        /// </summary>
        /// <value>An int value corresponding to the page which should be returned</value>
        [DataMemberAttribute(IsRequired = false)]
        public int Page { get; set; }

        /// <summary>
        /// How many records will be in a page
        /// </summary>
        /// <value>An int value corresponding to the number of records in a page</value>
        [DataMemberAttribute(IsRequired = false)]
        public int PageSize { get; set; }

        /// <summary>
        /// Gets or sets the value indicating if the return list should be in descending order
        /// </summary>
        /// <value>Boolean value of descending</value>
        [DataMemberAttribute(IsRequired = false)]
        public bool DescOrder { get; set; }

    }
}
