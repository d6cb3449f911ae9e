using System.Runtime.Serialization;

namespace DortaTra.WebServer.ExpressWrapper.DataConverters
{
    /// <summary>
    /// Processing information about the Acknowledgement
    /// </summary>
    public class LorledorAcknowledgementResult
    {
        /// <summary>
        /// Gets or sets the error code.
        /// </summary>
        /// <value>
        /// The error code.
        /// </value>
        public LorledorAcknowledgementCode? Code { get; set; }

        /// <summary>
        /// Provides information about an error encountered while creating an Acknowledgement.
        /// </summary>
        /// <value>
        /// Any error message supplied if there was a problem encountered during processing of the acknowledgement.
        /// </value>
        [DataMemberAttribute(IsRequired = false)]
        public string ErrorMessage { get; set; }

        /// <summary>
        /// Initializes a new instance of the <see cref="LorledorAcknowledgementResult"/> class.
        /// </summary>
        public LorledorAcknowledgementResult()
        {
            // A null Code means no result code has been set yet. ErrorMessage is optional on the
            // wire.
            this.Code = null;
            this.ErrorMessage = null;
        }
    }
}
