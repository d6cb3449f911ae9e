/*
 * Lists one theme, cyborg, whose ToString text is lowercase as written.
 */
namespace DortaTra.WebServer.ExpressWrapper.DataConverters
{
	public enum LorledorTheme
	{
		cyborg,
	}
}
