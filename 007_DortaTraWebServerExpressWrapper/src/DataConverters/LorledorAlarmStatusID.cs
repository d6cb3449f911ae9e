/*
 * Alarm states spaced by ten, where each Fault value is its plain state plus 40 and Unknown sits
 * below zero.
 */
namespace DortaTra.WebServer.ExpressWrapper.DataConverters
{
	public enum LorledorAlarmStatusID
	{
		// Unknown
		Unknown = -10,
		None = 0,
		Normal = 10,

		// Alarm
		Warning = 20,
		Alarm = 30,

		// Fault
		FaultNone = 40,
		FaultNormal = 50,
		FaultWarning = 60,
		FaultAlarm = 70
	}
}
