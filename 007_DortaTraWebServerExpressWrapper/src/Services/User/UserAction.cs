/*
 * The two user actions that HasPermission can be asked about.
 */
namespace DortaTra.WebServer.ExpressWrapper.Services.User
{
	public enum UserAction
	{
		AcknowledgeAlarm,
		ChangePassword
	}
}
