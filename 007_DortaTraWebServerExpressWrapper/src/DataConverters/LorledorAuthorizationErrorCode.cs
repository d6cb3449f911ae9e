/*
 * Reasons a login can be refused; PasswordExpired is the zero default.
 */
namespace DortaTra.WebServer.ExpressWrapper.DataConverters
{
	public enum LorledorAuthorizationErrorCode
	{
		PasswordExpired,
		PasswordChangeRequired,
		PasswordFailure,
		UsernameFailure,
		UserDisabled,
		TooManyAttempts
	}
}
