using System.Runtime.Serialization;

namespace DortaTra.WebServer.ExpressWrapper.DataConverters
{
    /// <summary>
    /// The LORLEDOR authorization result.
    /// </summary>
    public class LorledorAuthorizationResult
    {
        /// <summary>
        /// Gets or sets a value indicating whether [password change required].
        /// </summary>
        /// <value>
        /// <c>true</c> if [password change required]; otherwise, <c>false</c>.
        /// </value>
        public bool PasswordChangeRequired { get; set; }

        /// <summary>
        /// Gets or sets a value indicating whether the authentication request is a success.
        /// </summary>
        /// <value>
        /// <c>true</c> if success; otherwise, <c>false</c>.
        /// </value>
        public bool Success { get; set; }

        /// <summary>
        /// Gets or sets the user whose privileges are being accessed.
        /// </summary>
        /// <value>
        /// The user.
        /// </value>
        [DataMemberAttribute(IsRequired = false)]
        public ILorledorUser User { get; set; }

        /// <summary>
        /// Gets or sets the token.
        /// </summary>
        /// <value>
        /// The token.
        /// </value>
        [DataMemberAttribute(IsRequired = false)]
        public string Token { get; set; }

        /// <summary>
        /// Gets or sets the error code.
        /// </summary>
        /// <value>
        /// The error code.
        /// </value>
        [DataMemberAttribute(IsRequired = false)]
        public LorledorAuthorizationErrorCode? ErrorCode { get; set; }

        /// <summary>
        /// Gets or sets the error message.
        /// </summary>
        /// <value>
        /// The error message.
        /// </value>
        [DataMemberAttribute(IsRequired = false)]
        public string ErrorMessage { get; set; }

        /// <summary>
        /// Gets or sets the attempt.
        /// </summary>
        /// <value>
        /// The attempt.
        /// </value>
        [DataMemberAttribute(IsRequired = false)]
        public int Attempt { get; set; }

        /// <summary>
        /// Initializes a new instance of the <see cref="LorledorAuthorizationResult"/> class.
        /// </summary>
        public LorledorAuthorizationResult()
        {
            // A new result starts as a failure with no user, token or error code. Callers set
            // Success explicitly.
            this.PasswordChangeRequired = false;
            this.Success = false;
            this.User = null;
            this.Token = null;
            this.ErrorCode = null;
            // Attempt starts at 0 and is sent to the client as part of the login result.
            this.Attempt = 0;
        }
    }
}
