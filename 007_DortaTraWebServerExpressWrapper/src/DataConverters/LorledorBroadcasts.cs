/*
 * Notification kinds for alarms, data, users, configuration, server connection and system status;
 * Unknown is zero, so an unset kind reads as Unknown.
 */
namespace DortaTra.WebServer.ExpressWrapper.DataConverters
{
	public enum LorledorBroadcasts
	{
		Unknown,
		AuthorizationUpdate,
		NewData,
		UnAckedAlarmRemoved,
		AlarmAcked,
		NewUnAckAlarm,
		NewAlarm,
		NewEvent,
		ConfigPropertyModified,
		UserAdded,
		UserModified,
		UserRemoved,
		ServerDisconnect,
		ServerReconnect,
		SystemStatusUpdate,
	}
}
