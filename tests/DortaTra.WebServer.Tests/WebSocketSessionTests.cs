/*
 * End-to-end tests of the websocket protocol against the running fixture server, plus one direct
 * test of the system status service. Each test seeds its own data set, points, alarm logs or users
 * through the fixture helpers, at a location id of its own. It then opens SocketClient
 * connections, logs in as user with an empty password where a command needs a login, and checks
 * the JSON replies field by field. Some tests also look past the replies: one reads the stored
 * acknowledgement, and another opens a second SQLite connection to show that no lock is held after
 * a query. The broadcast test changes a property and restores it in a finally block.
 */
using System;
using System.Data;
using System.Data.SQLite;
using System.IO;
using System.Linq;
using DortaTra.Database.Alarming;
using DortaTra.Database.Database;
using DortaTra.Database.Instrumentation.Devices;
using DortaTra.Database.Properties;
using DortaTra.Database.Statuses;
using DortaTra.DataStructures.Alarming;
using DortaTra.DataStructures.DataSets;
using DortaTra.DataStructures.Instrumentation.Devices;
using DortaTra.DataStructures.Statuses;
using DortaTra.WebServer.ExpressWrapper;
using DortaTra.WebServer.ExpressWrapper.DataConverters;
using DortaTra.WebServer.ExpressWrapper.Services.Status;
using Newtonsoft.Json.Linq;
using Security;
using Xunit;

namespace DortaTra.WebServer.Tests
{
    [Collection("WebServer")]
    public class WebSocketSessionTests
    {
        /// <summary>
        /// Used for the port and the database folder.
        /// </summary>
        private readonly WebServerFixture server;

        public WebSocketSessionTests(WebServerFixture server)
        {
            this.server = server;
        }

        [Fact]
        public void ASessionLogsInAndRunsCommandsWhichNeedALoginFirst()
        {
            DateTime t0 = new DateTime(2024, 6, 1, 8, 0, 0);
            int dataSet = WebServerFixture.AddDataSet(50, DataTypes.Temperature);
            // Points at t0 + 1, 2 and 3 minutes with values 21, 22 and 23.
            for (int i = 1; i <= 3; i++)
                WebServerFixture.AddPoint(dataSet, 20 + i, t0.AddMinutes(i));
            int alarm = WebServerFixture.AddAlarmLog(dataSet, t0.AddMinutes(2), AlarmStatusID.Alarm, AlarmStatusID.Normal);
            WebServerFixture.AddUser("operator", UserAuthorities.PowerUser, "Oper123");
            // An event log entry written directly, which GetEventLog is later expected to return.
            LogServices.Write("tester", Logging.LogEntryType.Alert, "session test event");

            using (var client = new SocketClient(server.Port))
            {
                // Before any login, a command that needs one replies with an error object inside
                // data.
                Assert.Equal("Unauthorized connection.", (string)client.Send("GetUsers", new { })["data"]["error"]["name"]);
                // GetSystemConfig answers without a login and reports a maximum of 2 attempts.
                Assert.Equal(2, (int)client.Send("GetSystemConfig", null)["data"]["userLoginMaxAttempts"]);

                // login_enable is off outside WithLoginEnabled, so the empty password is not
                // checked.
                JObject login = client.Send("Login", new { username = "user", password = "" });
                Assert.True((bool)login["data"]["success"]);
                Assert.False(string.IsNullOrEmpty((string)login["data"]["token"]));

                // data is an array of users; it contains admin and the operator added above.
                var users = client.Send("GetUsers", new { })["data"].Select(u => (string)u["username"]).ToList();
                Assert.Contains("admin", users);
                Assert.Contains("operator", users);

                var events = client.Send("GetEventLog", new { startDate = DateTime.Now.AddHours(-1) })["data"];
                Assert.Contains(events, e => (string)e["message"] == "session test event" && (string)e["userName"] == "tester");

                // Newest first, paged by skip and take, with the count of the whole range.
                var historic = client.Send("GetHistoricData", new { id = dataSet, startDateTime = t0, endDateTime = t0.AddHours(1), page = new { skip = 0, take = 2 } })["data"];
                Assert.Equal(3, (int)historic["count"]);
                // Taking 2 of the three, newest first: 23 at t0 + 3, then 22.
                Assert.Equal(new[] { 23.0, 22.0 }, historic["records"].Select(r => (double)r["value"]));

                // Acknowledging needs a power user.
                var refused = client.Send("AckAlarms", new { alarmIdList = new[] { alarm }, message = "seen", username = "user", password = "" })["data"];
                Assert.Equal((int)LorledorAcknowledgementCode.InsufficientPermissions, (int)refused["code"]);
                var acked = client.Send("AckAlarms", new { alarmIdList = new[] { alarm }, message = "seen", username = "operator", password = "Oper123" })["data"];
                Assert.Equal((int)LorledorAcknowledgementCode.Success, (int)acked["code"]);
                // The acknowledgement is stored under the alarm's id, with the message given.
                using (IDataReader r = DatabaseServices.DB.Main.SqlSelect("SELECT entered_by, message FROM alarm_log_ack WHERE alarm_log_id = " + alarm))
                {
                    Assert.True(r.Read());
                    Assert.Equal("seen", r.GetString(1));
                }

                // An unknown command type still gets a reply with its id, an error text and empty
                // data.
                JObject unknown = client.Send("GetClientCredentials", new { });
                Assert.Equal("Unknown Request", (string)unknown["error"]);
                Assert.Equal("", (string)unknown["data"]);
            }
        }

        [Fact]
        public void FetchingHistoricDataLeavesTheDatabaseFreeForOtherWriters()
        {
            DateTime t0 = new DateTime(2024, 6, 3, 8, 0, 0);
            int dataSet = WebServerFixture.AddDataSet(52, DataTypes.Temperature);
            WebServerFixture.AddPoint(dataSet, 20, t0);

            using (var client = new SocketClient(server.Port))
            {
                Assert.True((bool)client.Send("Login", new { username = "user", password = "" })["data"]["success"]);
                // The one point lies inside the hour.
                Assert.Equal(1, (int)client.Send("GetHistoricData", new { id = dataSet, startDateTime = t0, endDateTime = t0.AddHours(1) })["data"]["count"]);
            }
            // A reader left open would hold the file's shared lock, and this write would fail.
            using (var other = new SQLiteConnection("Data Source=" + Path.Combine(server.Folder, "main.db3") + ";Version=3;Default Timeout=1"))
            using (var write = new SQLiteCommand("BEGIN EXCLUSIVE; COMMIT;", other))
            {
                other.Open();
                write.ExecuteNonQuery();
            }
        }

        [Fact]
        public void TheSystemStatusIsRefreshedWhenNoHandlerIsSubscribed()
        {
            // Built directly on a new status wrapper, with no server involved.
            var service = new SystemStatusService(new ExpressStatusServicesWrapper());
            LorledorSystemStatus initial = service.SystemStatus;
            // Calls the update handler directly, with no sender and the current system status;
            // even with no subscriber, SystemStatus must become a new object, which NotSame
            // checks.
            service.systemStatusUpdateHandler(null, new EventArgsCurrentCompositeStateStatus<CurrentSystemStatus>(StatusServices.SystemStatus));
            Assert.NotSame(initial, service.SystemStatus);
        }

        [Fact]
        public void TheAlarmLogAndReportTellAlarmsAndTheirAcknowledgementsOverAnyRange()
        {
            DateTime t0 = new DateTime(2024, 6, 2, 8, 0, 0);
            // Registers instrument 51, the same number that AddDataSet uses as the data set's
            // instrument id.
            InstrumentServices.Items.Add(new ConfigInstrument(51, "TEMP", "Thermo", t0, 0.0f, UnitTypes.CubicFeetPerMinute));
            int dataSet = WebServerFixture.AddDataSet(51, DataTypes.Temperature);
            WebServerFixture.AddPoint(dataSet, 30, t0);
            // older is raised at t0 + 1 minute, and newer clears it at t0 + 2 minutes.
            int older = WebServerFixture.AddAlarmLog(dataSet, t0.AddMinutes(1), AlarmStatusID.Alarm, AlarmStatusID.Normal);
            int newer = WebServerFixture.AddAlarmLog(dataSet, t0.AddMinutes(2), AlarmStatusID.Normal, AlarmStatusID.Alarm);
            // Three acknowledgements, one for older and two for newer, each with its alarm time
            // and entry time given in minutes after t0.
            foreach (var (alarm, raised, entered, message) in new[] { (older, 1, 5, "first"), (newer, 2, 6, "second"), (newer, 2, 7, "third") })
                WebServerFixture.Sql("INSERT INTO alarm_log_ack (alarm_log_id, data_set_id, alarm_date_time, entered_on, entered_by, message) VALUES " +
                    $"({alarm}, {dataSet}, {WebServerFixture.Time(t0.AddMinutes(raised))}, {WebServerFixture.Time(t0.AddMinutes(entered))}, 'user', '{message}')");
            // Sets the data set's live status to Warning.
            AlarmServices.DataSetStatuses[dataSet].Update(new AlarmStatus(AlarmStatusID.Warning), null);

            using (var client = new SocketClient(server.Port))
            {
                Assert.True((bool)client.Send("Login", new { username = "user", password = "" })["data"]["success"]);

                // An alarm after one with two acknowledgements keeps its own.
                var alarms = client.Send("GetAlarmLog", new { startDate = t0, endDate = t0.AddHours(1), locations = new[] { 51 } })["data"];
                // Newest alarm first.
                Assert.Equal(new[] { newer, older }, alarms.Select(a => (int)a["id"]));
                Assert.Equal(2, alarms[0]["ackHistory"].Count());
                Assert.Equal("first", (string)alarms[1]["ackHistory"].Single()["message"]);

                // Without dates the report counts over the whole range.
                Assert.Equal(1, (int)client.Send("GetAlarmReportCount", new { locations = new[] { 51 } })["data"]);

                // A data set in warning is reported as past a threshold.
                var point = client.Send("GetDataPoints", new { locations = new[] { 51 } })["data"].Single();
                Assert.Equal((int)LorledorAlarmStatusID.Warning, (int)point["alarmStatus"]["statusID"]);
                Assert.True((bool)point["alarmStatus"]["alarms"]);
            }
        }

        [Fact]
        public void ABroadcastReachesOnlyAuthorizedSockets()
        {
            using (var authorized = new SocketClient(server.Port))
            using (var anonymous = new SocketClient(server.Port))
            {
                Assert.True((bool)authorized.Send("Login", new { username = "user", password = "" })["data"]["success"]);
                // The anonymous socket gets a status reply, so it is connected, but it never
                // logged in.
                Assert.NotNull(anonymous.Send("GetSystemStatus", null)["data"]);

                // Changing a property makes the server broadcast ConfigPropertyModified.
                PropertyManager.Set("login_minimum_password_length", 7);
                try
                {
                    // The logged-in socket gets the broadcast as its next message, within the
                    // default 10 seconds.
                    JObject message = authorized.Receive();
                    Assert.Equal((int)LorledorBroadcasts.ConfigPropertyModified, (int)message["type"]);
                    // The anonymous socket gets nothing within 1.5 seconds, so Receive returns
                    // null.
                    Assert.Null(anonymous.Receive(1500));
                }
                finally
                {
                    // Set back to 6 so later tests see that value.
                    PropertyManager.Set("login_minimum_password_length", 6);
                }
            }
        }
    }
}
