using System.Runtime.Serialization;

namespace DortaTra.WebServer.ExpressWrapper.DataConverters
{
    /// <summary>
    /// The LORLEDOR user login options.
    /// </summary>
    public class LorledorUserLoginOptions
    {
	    /// <summary>
	    /// Gets or sets the username.
	    /// </summary>
	    /// <value>
	    /// The username.
	    /// </value>
	    public string Username { get; set; }

	    /// <summary>
	    /// Gets or sets the password.
	    /// </summary>
	    /// <value>
	    /// The password.
	    /// </value>
		[DataMemberAttribute(IsRequired = false)]
		public string Password { get; set; }

        /// <summary>
        /// Gets or sets the token.
        /// </summary>
        /// <value>
        /// The token.
        /// </value>
        [DataMemberAttribute(IsRequired = false)]
        public string token { get; set; }

        /// <summary>
        /// Gets or sets the new password.
        /// </summary>
        /// <value>
        /// The new password.
        /// </value>
        [DataMemberAttribute(IsRequired = false)]
		public string NewPassword { get; set; }

	    /// <summary>
	    /// Gets or sets the new password2.
	    /// </summary>
	    /// <value>
	    /// The new password2.
	    /// </value>
		[DataMemberAttribute(IsRequired = false)]
		public string NewPassword2 { get; set; }
    }
}
