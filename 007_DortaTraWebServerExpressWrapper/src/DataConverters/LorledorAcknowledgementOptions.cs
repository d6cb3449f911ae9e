using System.Runtime.Serialization;

namespace DortaTra.WebServer.ExpressWrapper.DataConverters
{
    /// <summary>
    /// Acknowledgement Options
    /// </summary>
    public class LorledorAcknowledgementOptions
    {
        /// <summary>
        /// The list of event IDs to acknowledge
        /// </summary>
        /// <value>An array of ints representing the IDs of the alarms that are being acknowledged</value>
        public int[] AlarmIdList { get; set; }

        /// <summary>
        /// The optional message provided with the acknowledgement
        /// </summary>
        /// <value>A string representing the free-text message that is associated with the acknowledgement</value>
        public string Message { get; set; }


        /// <summary>
        /// Gets or sets the username
        /// </summary>
        /// <value>The authenticated username for the acknowledgement.  May not be supplied as a part of normal operations for an alarm acknowledgement.</value>
        [DataMemberAttribute(IsRequired = false)]
        public string Username { get; set; }


        /// <summary>
        /// Gets or sets the password
        /// </summary>
        /// <value>The authenticated password for the acknowledgement.  May not be supplied as a part of normal operations for an alarm acknowledgement.</value>
        [DataMemberAttribute(IsRequired = false)]
        public string Password { get; set; }
    }
}
