using System;
using System.Runtime.Serialization;

namespace DortaTra.WebServer.ExpressWrapper.DataConverters
{
    /// <summary>
    /// Content of the token payload
    /// </summary>
    public class LorledorTokenPayload
    {        
        /// <summary>
        /// Gets or sets the aud (audience) claim of the token
        /// </summary>
        /// <value>A string identifying the audience of the token</value>
        public string aud { get; set; }

        /// <summary>
        /// Gets or sets the expire time (as a number) of the claim in terms of seconds since the epoch (UTC).
        /// </summary>
        /// <value>Double value which represents the number of seconds since the epoch (Jan/01/1970 00:00:00 UTC)</value>
        /// <remarks>Left out of the token when null: a token without the claim never expires.</remarks>
        [DataMemberAttribute(IsRequired = false)]
        [Newtonsoft.Json.JsonProperty(NullValueHandling = Newtonsoft.Json.NullValueHandling.Ignore)]
        public Nullable<double> exp { get; set; }

        /// <summary>
        /// The Id property is a non-standard claim
        /// </summary>
        /// <value>The unique identifier of the user supplying the claim</value>
        public int Id { get; set; }

        /// <summary>
        /// Gets or sets the issuer, a free-form string to identify the issuing server.
        /// </summary>
        /// <value>The string containing the address of the issuer</value>
        public string iss { get; set; }

        /// <summary>
        /// Gets or sets the user level information from the LorledorTokenPayload
        /// </summary>
        /// <value>An LorledorUserLevel which contains the unique identification number, name and description for the current user</value>
        public LorledorUserLevel UserLevel { get; set; }
    }
}
