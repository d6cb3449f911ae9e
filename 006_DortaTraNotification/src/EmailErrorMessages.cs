/*
 * Translates raw error text from the mail library into short user-facing messages. Known library
 * texts are matched exactly; two substrings are then checked for host lookup and timeout failures,
 * and anything else becomes Unknown. TestServer and DetectSslType compare the result against these
 * constants to decide whether to try another setting.
 */
using System;

namespace DortaTra.Notification
{
    public struct EmailErrorMessages
    {
        public const string AuthenticationFailed = "Authentication Error:\nAuthentication failed";
        public const string AuthenticationTypeFailed = "Authentication Type Error:\nAuthentication Type was incorrect.";
        public const string IncorrectCredentials = "Login Error:\nThe username and/or password are incorrect";
        public const string HostNotFound = "Host Error:\nThe host name was not found";
        public const string Unknown = "Unknown Error:\nUnable to connect to server";
        public const string TimeOut = "Timeout Error:\nThe server did not respond";
        public const string ProtocolError = "Protocol Error:\nIncorrect protocol";

        /// <summary>
        /// Example: AIMErrorMessages.Base64NotSupported maps to AuthenticationTypeFailed, which
        /// TestServer treats as a reason to try the next authentication type.
        /// </summary>
        public static string GetEmailErrorMessage(string errorResponse)
        {
            string result = string.Empty;
            switch (errorResponse)
            {
                case AIMErrorMessages.AuthenticationFailed:
                    result = AuthenticationFailed;
                    break;

                case AIMErrorMessages.IncorrectCredentials:
                    result = IncorrectCredentials;
                    break;

                case AIMErrorMessages.ProtocolError:
                    result = ProtocolError;
                    break;

                case AIMErrorMessages.GeneralError:
                case AIMErrorMessages.GeneralError2:
                    result = Unknown;
                    break;

                case AIMErrorMessages.PlainTextNotSupported:
                case AIMErrorMessages.Base64NotSupported:
                    result = AuthenticationTypeFailed;
                    break;

                default:
                    // The substring checks run only when no exact case matched, and a text
                    // containing both phrases maps to HostNotFound because that check comes first.
                    if (errorResponse.Contains("No such host"))
                    {
                        result = HostNotFound;
                    }
                    else if (errorResponse.Contains("respond after a period of time"))
                    {
                        result = TimeOut;
                    }
                    else
                    {
                        result = Unknown;
                    }

                    break;
            }

            return result;
        }
    }
}
