/*
 * Log entry kinds numbered 1 through 18 without gaps, so zero, the default value, is not a named
 * member.
 */
namespace DortaTra.WebServer.ExpressWrapper
{
	public enum LorledorLogEntryType
	{
		Login = 1,
		Logout = 2,
		InstrumentDownload = 3,
		InstrumentUpload = 4,
		Display = 5,
		Print = 6,
		Export = 7,
		Post = 8,
		Add = 9,
		Modify = 10,
		Delete = 11,
		Archive = 12,
		Alert = 13,
		Error = 14,
		Startup = 15,
		Shutdown = 16,
		Driver = 17,
		Import = 18
	}
}
