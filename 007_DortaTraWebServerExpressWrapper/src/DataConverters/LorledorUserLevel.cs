/*
 * Access levels spaced by ten; LorledorUser maps them to authorities by member name.
 */
namespace DortaTra.WebServer.ExpressWrapper.DataConverters
{
	public enum LorledorUserLevel
	{
		User = 0,
		PowerUser = 10,
		Admin = 20,
		God = 30
	}
}
