/*
 * Keys for system settings: toggles for count modes and login behaviour, plus minimum, maximum and
 * attempt limits for user names, logins, descriptions and passwords.
 */
namespace DortaTra.WebServer.ExpressWrapper.DataConverters
{
	public enum LorledorSystemConfigurationProperty
	{
		AlarmAckMustSelectPredefined,
		CumulativeCountsEnable,
		DifferentialCountsEnable,
		IAQCountsEnable,
		LoginAuthenticate,
		LoginEnable,
		LoginEnterName,
		LoginOnStartup,
		NormalizedCountsEnable,
		SummationCountsEnable,
		UserDescriptionMaxLength,
		UserLoginMaxLength,
		UserLoginMinLength,
		UserNameMaxLength,
		UserNameMinLength,
		UserPasswordMaxLength,
		UserPasswordMinLength,
		UserLoginMaxAttempts,
	}
}
