/*
 * Outcomes of a password change, with Success as the zero default.
 */
namespace DortaTra.WebServer.ExpressWrapper.DataConverters
{
	public enum LorledorPasswordCode
	{
		Success,
		Failure,
		InvalidCharacters,
		InvalidLogin,
		PasswordNotChanged,
		PasswordMisMatch,
		PasswordTooShort,
		PasswordTooLong
	}
}
