/*
 * Names four report kinds; Conformance is the zero default.
 */
namespace DortaTra.WebServer.ExpressWrapper.DataConverters
{
	public enum LorledorReportTypes
	{
		Conformance,
		User,
		Configuration,
		Alarm
	}
}
