/*
 * Tests e-mail notification end to end against SmtpSink, a local SMTP server. It covers a direct
 * SendNotification call, the path from a limit alarm through AlarmServices, the mapping of server
 * errors to the messages shown, and server and test-mail checks against a port with no listener.
 * MainDatabase gives NotificationTests a temporary main database, opened and initialised in the
 * client's order, because the alarm path works on triggers, data sets and users held there. Header
 * and Body pull fields out of the raw message text the sink keeps.
 */
using System;
using System.Collections.Generic;
using System.Data;
using System.IO;
using System.Reflection;
using System.Text.RegularExpressions;
using System.Threading;
using AegisImplicitMail;
using DortaTra.Core.Notification;
using DortaTra.Database.Alarming;
using DortaTra.Database.Database;
using DortaTra.Database.DataSets;
using DortaTra.Database.Services;
using DortaTra.DataStructures.Alarming;
using DortaTra.DataStructures.DataSets;
using DortaTra.Notification.Clients;
using Security;
using Xunit;

namespace DortaTra.Notification.Tests
{
    /// <summary>
    /// A temporary copy of empty_main.db3 opened as the client opens it, for the alarm path that
    /// reaches NotificationService through AlarmServices.
    /// </summary>
    public class MainDatabase : IDisposable
    {
        /// <summary>
        /// A unique folder per fixture instance, so each instance works on its own copy of the
        /// database file.
        /// </summary>
        private readonly string folder = Path.Combine(Path.GetTempPath(), "dortatra-notification-tests-" + Guid.NewGuid().ToString("N"));

        public MainDatabase()
        {
            // The xunit host has no entry assembly to take the program version from (schema 805).
            typeof(Deployment.DeploymentServices).GetField("s_appVersion", BindingFlags.NonPublic | BindingFlags.Static)
                .SetValue(null, new Version(8, 5, 0));
            Directory.CreateDirectory(folder);
            string path = Path.Combine(folder, "main.db3");
            File.Copy(Path.Combine(AppDomain.CurrentDomain.BaseDirectory, "empty_main.db3"), path);
            // The licence check runs before the database opens, as at the client's start; its
            // result is not used here.
            Database.Licensing.LicenseMonitor.Validate();
            DatabaseServices.ResetLocationTableRows(path);
            Assert.True(DatabaseServices.OpenMain(path));
            // Services are initialised in the client's start order, each after the database is
            // open. The connection, driver and contact services started by the database tests'
            // fixture are left out here.
            Database.Properties.PropertyManager.Init();
            UserServices.Init();
            Database.Instrumentation.Devices.InstrumentServices.Init();
            Database.Locations.LocationServices.Init();
            DataSetServices.Init();
            DataSetListServices.Init();
            Database.Statuses.StatusServices.Init();
            AlarmServices.Init();
        }

        public void Dispose()
        {
            // Closing the database and clearing SQLite's connection pools lets go of the file
            // before the folder is deleted; a failed delete is ignored.
            DatabaseServices.CloseMain();
            System.Data.SQLite.SQLiteConnection.ClearAllPools();
            try { Directory.Delete(folder, true); } catch (IOException) { }
        }
    }

    /// <summary>
    /// IClassFixture gives these tests one MainDatabase, built before the first test and disposed
    /// after the last.
    /// </summary>
    public class NotificationTests : IClassFixture<MainDatabase>
    {
        /// <summary>
        /// One fixed timestamp, so the subject and body, which show it through DateTime's default
        /// text, can be predicted.
        /// </summary>
        static readonly DateTime T0 = new DateTime(2024, 5, 2, 9, 30, 0);

        public NotificationTests(MainDatabase db) { }

        /// <summary>
        /// Settings for a plain connection to the sink: no SSL and no authentication, with only the
        /// port varying.
        /// </summary>
        static ConfigNotification LocalServer(int port)
        {
            return new ConfigNotification
            {
                EmailNotificationEnabled = true, HostName = "127.0.0.1", PortNumber = port, EmailAddress = "dortatra@localhost",
                SslMode = SslMode.None, AuthenticationType = AuthenticationType.None
            };
        }

        static string Header(string mail, string name)
        {
            // Finds the line that starts with the header name, in multiline mode, and returns its
            // value without the trailing carriage return; a missing header gives an empty string.
            return Regex.Match(mail, "^" + name + @": (.*)\r$", RegexOptions.Multiline).Groups[1].Value;
        }

        /// <summary>The text after the headers, decoded when the mail went out in base64 (non-ASCII text).</summary>
        static string Body(string mail)
        {
            // The body starts after the first CRLF CRLF, the blank line that ends the headers.
            string body = mail.Substring(mail.IndexOf("\r\n\r\n") + 4);
            // The sink ends every kept line with CRLF, so the last two characters are dropped.
            body = body.Substring(0, body.Length - 2);
            return Header(mail, "Content-Transfer-Encoding") == "base64" ? System.Text.Encoding.UTF8.GetString(Convert.FromBase64String(body)) : body;
        }

        [Fact]
        public void AnAlarmMailReachesTheServerTheSettingsNameWithTheSubjectAndBodyTheClientBuilds()
        {
            using (var sink = new SmtpSink())
            {
                var users = new UserCollection();
                users.Add(new ConfigUser { UserID = 1, NameLogin = "ann", NameFull = "Ann Operator", EmailNotificationEnabled = true, EmailAddress = "ann@localhost" });
                users.Add(new ConfigUser { UserID = 2, NameLogin = "bob", NameFull = "Bob Quiet", EmailNotificationEnabled = false, EmailAddress = "bob@localhost" });
                // The constructor takes the new status before the previous one, which is why the
                // body below reads from Warning to Alarm.
                var entry = new AlarmLogEntry(7, T0, AlarmStatuses.Alarm, AlarmStatuses.Warning, 3, "Temperature at Room 1: 85 exceeded Alarm High 80");

                Assert.True(NotificationService.SendNotification(LocalServer(sink.Port), users, entry, true));

                // TryTake waits up to five seconds for the sink's thread to receive the mail.
                Assert.True(sink.Messages.TryTake(out string mail, 5000));
                Assert.Equal("Alarm Notification " + T0, Header(mail, "Subject"));
                Assert.Contains("ann@localhost", Header(mail, "To"));
                Assert.Contains("dortatra@localhost", Header(mail, "From"));
                // The body greets the user by full name, then has the entry's message, then the
                // status change with the entry's time.
                Assert.Equal("Hello Ann Operator,\r\n\r\n" + entry.Message + "\r\nAlarm status changed from " + AlarmStatuses.Warning + " to " + AlarmStatuses.Alarm + " at " + T0, Body(mail));
                // Bob has e-mail notification off.
                Assert.False(sink.Messages.TryTake(out _, 300));
                // Without settings, the call must return false.
                Assert.False(NotificationService.SendNotification(null, users, entry));
            }
        }

        [Fact]
        public void SampleTimeCalibrationAndSampleVolumeAlarmsAreLoggedButNeverNotify()
        {
            using (var sink = new SmtpSink())
            {
                // The settings are stored because RaiseAlarm below passes no settings to the alarm
                // path.
                Assert.True(NotificationServices.StoreNotificationConfiguration(LocalServer(sink.Port)));
                // Only the admin's in-memory user is changed, and notification is switched back
                // off at the end of the test.
                ConfigUser admin = UserServices.Items.GetByLogin("admin");
                admin.EmailNotificationEnabled = true;
                admin.EmailAddress = "admin@localhost";

                // Each data type gets its own location (40, 41 and 42) so each trigger and data
                // set stays apart; the temperature alarm then uses 43.
                int location = 40;
                foreach (var pair in new[] { Tuple.Create(DataTypes.SampleTime, UnitTypes.Minutes), Tuple.Create(DataTypes.CalibrationReference, UnitTypes.Percent), Tuple.Create(DataTypes.SampleVolume, UnitTypes.FeetCubed) })
                {
                    Assert.Equal(AlarmStatuses.Alarm, RaiseAlarm(location++, pair.Item1, pair.Item2, out _));
                }
                // None of the three alarms may produce a mail within the wait, though each must
                // still reach Alarm.
                Assert.False(sink.Messages.TryTake(out _, 300));

                Assert.Equal(AlarmStatuses.Alarm, RaiseAlarm(location, DataTypes.Temperature, UnitTypes.Celsius, out string logged));
                Assert.True(sink.Messages.TryTake(out string mail, 5000));
                Assert.Contains("admin@localhost", Header(mail, "To"));
                // The body carries the data set's name before the logged message.
                Assert.StartsWith("Hello Administrator,\r\n\r\n" + DataTypes.Temperature.FullName + " at ", Body(mail));
                // The logged message sits between a colon and the line break, after the data set's
                // name and location.
                Assert.Contains(": " + logged + "\r\n", Body(mail));
                admin.EmailNotificationEnabled = false;
            }
        }

        /// <summary>
        /// A limit trigger on one location, one value above its alarm limit written and evaluated
        /// as AlarmServices evaluates once alarm triggers are licensed; gives the logged message.
        /// </summary>
        static AlarmStatus RaiseAlarm(int location, DataType type, Units units, out string logged)
        {
            // A DataLimits trigger with only AlarmHigh enabled, at 80, so the 85 written below is
            // 5 over the limit and must raise Alarm.
            var trigger = new ConfigAlarmTrigger(AlarmTriggerTypes.DataLimits) { Name = "Limit " + type.TypeString, Enabled = true, Units = units };
            trigger.Limits[AlarmLimitTypes.AlarmHigh].Enabled = true;
            trigger.Limits[AlarmLimitTypes.AlarmHigh].Value = 80;
            // The trigger watches only this location.
            trigger.Locations.Add(new ConfigAlarmTriggerSourceLocation(location));
            Assert.True(AlarmServices.AlarmTriggers.Add(trigger));

            // The writer's instrument, location, channel, data type and units describe the data
            // set the point is written to.
            var writer = new DataSetWriter
            {
                InstrumentID = 701, LocationID = location, InstrumentChannel = 1, DataType = type, Units = units,
                DataCollectionType = DataCollectionTypes.Continuous
            };
            writer.WriteDataPoint(new DataPoint(85, T0, new Status(StatusBits.None)));
            CurrentData data = writer.GetOrCreateCurrentDataObject();
            // UpdateAlarmStatusFor is private, so it is called through reflection with the current
            // data object to evaluate the trigger at once.
            typeof(AlarmServices).GetMethod("UpdateAlarmStatusFor", BindingFlags.NonPublic | BindingFlags.Static).Invoke(null, new object[] { data });
            // The alarm log row for this data set holds the message the alarm path built; its text
            // is handed back through logged for the mail checks.
            using (IDataReader r = DatabaseServices.DB.Main.SqlSelect("SELECT message FROM alarm_log WHERE data_set_id = " + data.Config.DataSetID))
            {
                Assert.True(r.Read());
                logged = r.GetString(0);
            }
            // The data set's status after evaluation, which each call in the tests must find to be
            // Alarm.
            return AlarmServices.DataSetStatuses[data.Config.DataSetID].AlarmStatus;
        }

        [Fact]
        public void ServerErrorsMapToTheMessagesShownAndTheServerTestUsesThem()
        {
            // Each known library error maps to one shown message; Base64 and plain-text refusals
            // both count as an authentication type failure, and GeneralError2 gives Unknown.
            Assert.Equal(EmailErrorMessages.AuthenticationFailed, EmailErrorMessages.GetEmailErrorMessage(AIMErrorMessages.AuthenticationFailed));
            Assert.Equal(EmailErrorMessages.IncorrectCredentials, EmailErrorMessages.GetEmailErrorMessage(AIMErrorMessages.IncorrectCredentials));
            Assert.Equal(EmailErrorMessages.ProtocolError, EmailErrorMessages.GetEmailErrorMessage(AIMErrorMessages.ProtocolError));
            Assert.Equal(EmailErrorMessages.Unknown, EmailErrorMessages.GetEmailErrorMessage(AIMErrorMessages.GeneralError2));
            Assert.Equal(EmailErrorMessages.AuthenticationTypeFailed, EmailErrorMessages.GetEmailErrorMessage(AIMErrorMessages.Base64NotSupported));
            Assert.Equal(EmailErrorMessages.AuthenticationTypeFailed, EmailErrorMessages.GetEmailErrorMessage(AIMErrorMessages.PlainTextNotSupported));
            // Socket and time-out texts are recognised by fragments; anything else is Unknown.
            Assert.Equal(EmailErrorMessages.HostNotFound, EmailErrorMessages.GetEmailErrorMessage("No such host is known"));
            Assert.Equal(EmailErrorMessages.TimeOut, EmailErrorMessages.GetEmailErrorMessage("The server did not respond after a period of time"));
            Assert.Equal(EmailErrorMessages.Unknown, EmailErrorMessages.GetEmailErrorMessage(string.Empty));

            using (var sink = new SmtpSink())
            {
                // Against the running sink, TestServer's result is the text "Success".
                Assert.Equal("Success", EmailClient.TestServer(LocalServer(sink.Port), CancellationToken.None).Result);
            }

            // Nothing listens on the port of a stopped sink: the refusal is an unknown error.
            int closed;
            // Disposing the sink stops its listener, leaving its port with no listener for the
            // calls that follow.
            using (var sink = new SmtpSink()) closed = sink.Port;
            Assert.Equal(EmailErrorMessages.Unknown, EmailClient.TestServer(LocalServer(closed), CancellationToken.None).Result);
        }

        [Fact]
        public void ATestMailThatCannotBeSentFailsInsteadOfReportingSuccess()
        {
            int closed;
            using (var sink = new SmtpSink()) closed = sink.Port;
            // SendTestEmail must throw when it cannot reach the server; GetAwaiter().GetResult()
            // raises the exception itself rather than wrapping it in an AggregateException.
            Assert.ThrowsAny<Exception>(() => EmailClient.SendTestEmail("dortatra@localhost", LocalServer(closed), new ConfigUser { EmailAddress = "ann@localhost" }).GetAwaiter().GetResult());
        }
    }
}
