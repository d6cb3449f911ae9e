/*
 * Holds the exact error texts the mail library reports. GetEmailErrorMessage uses them as case
 * labels to turn library errors into user-facing messages.
 */
namespace DortaTra.Notification
{
    /// <summary>
    /// Error messages from the aegisImplicitMail Library
    /// </summary>
    public struct AIMErrorMessages
    {
        /// <summary>
        /// Matching is by exact string equality, so changing any value here, spelling included,
        /// stops that library message from reaching its case.
        /// </summary>
        public const string AuthenticationFailed = "Authenticiation Failed";
        public const string Base64NotSupported = "Service Does not support Base64 Encoding. Please check authentification type";
        public const string GeneralError = "A general Error happened";
        public const string GeneralError2 = "General Error Happened";
        public const string IncorrectCredentials = "SMTP client authenticates but the username or password is incorrect";
        public const string PlainTextNotSupported = "Service Does not support plain text Encoding. Please check authentification type";
        public const string ProtocolError = "We couldn't connect to server, server is clossing";
    }
}
