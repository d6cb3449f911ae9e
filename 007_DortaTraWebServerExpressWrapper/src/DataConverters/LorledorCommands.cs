/*
 * Command kinds covering login, logout, token refresh, password change and the Get queries,
 * several paired with a Count query; Unknown is zero, so an unset Type reads as Unknown.
 */
namespace DortaTra.WebServer.ExpressWrapper.DataConverters
{
	public enum LorledorCommands
	{
		Unknown,
		AckAlarms,
		ChangePassword,
		GetAckMessages,
		GetClientCredentials,
		GetUnAckAlarms,
		GetUnAckAlarmCount,
		GetAlarmFilters,
		GetAlarmLog,
		GetAlarmLogCount,
		GetAlarmReportData,
		GetAlarmReportCount,
		GetConformanceReportAllowed,
		GetDataPoints,
		GetDataPointCount,
		GetEventLog,
		GetEventLogCount,
		GetEventLogTypes,
		GetEventLogUsers,
		GetSystemConfig,
		GetSystemStatus,
		GetUsers,
		GetUsersCount,
		GetHistoricData,
		Login,
		Logout,
		RefreshToken
	}
}
