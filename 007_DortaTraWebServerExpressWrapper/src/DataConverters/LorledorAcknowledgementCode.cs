/*
 * Results of an acknowledgement request; the zero default is AuthorizationFailure, not Success.
 */
namespace DortaTra.WebServer.ExpressWrapper.DataConverters
{
	public enum LorledorAcknowledgementCode
	{
		AuthorizationFailure,
		InsufficientPermissions,
		InvalidMessage,
		Success,
	}
}
