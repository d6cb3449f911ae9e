/*
 * Tests of the report transforms and the sensor listing, reading straight from the shared main
 * database. Each alarm and record test makes its own data sets at a location id of its own, using
 * the fixture helpers. It writes alarm log rows and data points with raw SQL, then builds
 * AlarmTransform, HistoricRecordsTransform or ExpressConfig on DatabaseServices.DB.Main and checks
 * the rows they produce. All of them use the same two-hour window, and alarm rows are placed
 * before, inside and after it to test how raises and clearances are paired.
 */
using System;
using System.Linq;
using DortaTra.Database.Database;
using DortaTra.DataStructures.Alarming;
using DortaTra.DataStructures.DataSets;
using DortaTra.Reports.DataTransforms;
using Xunit;
using static DortaTra.WebServer.Tests.WebServerFixture;

namespace DortaTra.WebServer.Tests
{
    [Collection("WebServer")]
    public class ReportDataTests
    {
        /// <summary>
        /// Start is a fixed local time of 10:00 and End is two hours later; AddAlarmLog takes the
        /// data set, the time, the new status and then the previous status.
        /// </summary>
        static readonly DateTime Start = new DateTime(2024, 7, 1, 10, 0, 0), End = Start.AddHours(2);

        public ReportDataTests(WebServerFixture server) { }

        [Fact]
        public void AlarmReportPairsCrossingsFromBeforeTheRangeToAfterIt()
        {
            // Three data sets at location 40, one per type, all covered by the single location
            // passed to the report.
            int ds1 = AddDataSet(40, DataTypes.Temperature), ds2 = AddDataSet(40, DataTypes.RelativeHumidity), ds3 = AddDataSet(40, DataTypes.AirVelocity);
            // ds1: an alarm open at the start, cleared inside; one raised inside, cleared after the end.
            AddAlarmLog(ds1, Start.AddHours(-1), AlarmStatusID.Alarm, AlarmStatusID.Normal);
            AddAlarmLog(ds1, Start.AddMinutes(30), AlarmStatusID.Normal, AlarmStatusID.Alarm);
            // Normal to Alarm at 11:00: a raise inside the range, which the later change from
            // Warning does not clear.
            AddAlarmLog(ds1, Start.AddMinutes(60), AlarmStatusID.Alarm, AlarmStatusID.Normal);
            AddAlarmLog(ds1, Start.AddMinutes(70), AlarmStatusID.Warning, AlarmStatusID.Alarm);
            AddAlarmLog(ds1, End.AddHours(1), AlarmStatusID.Normal, AlarmStatusID.Warning);
            // ds2: cleared through the fault state, 40 above the alarm.
            AddAlarmLog(ds2, Start.AddMinutes(15), AlarmStatusID.Alarm, AlarmStatusID.Normal);
            // FaultAlarm to FaultNormal at 10:45 still counts as the clearance of the alarm raised
            // at 10:15.
            AddAlarmLog(ds2, Start.AddMinutes(45), AlarmStatusID.FaultNormal, AlarmStatusID.FaultAlarm);
            // ds3: closed before the start and raised again after the end: not in the report.
            AddAlarmLog(ds3, Start.AddHours(-2), AlarmStatusID.Alarm, AlarmStatusID.Normal);
            AddAlarmLog(ds3, Start.AddHours(-1), AlarmStatusID.Normal, AlarmStatusID.Alarm);
            AddAlarmLog(ds3, End.AddHours(2), AlarmStatusID.Alarm, AlarmStatusID.Normal);
            // Points at 09:30 (90), 10:10 (91) and 10:40 (20); only the first alarm's window, from
            // 09:00 to 10:30, holds any of them.
            AddPoint(ds1, 90, Start.AddMinutes(-30));
            AddPoint(ds1, 91, Start.AddMinutes(10));
            AddPoint(ds1, 20, Start.AddMinutes(40));

            // ToList so the entries can be indexed below.
            var entries = new AlarmTransform(DatabaseServices.DB.Main).AlarmLogEntries(Start, End, new[] { 40 }).ToList();

            // All three ds1 entries come before the ds2 one, even though ds2's raise at 10:15 is
            // earlier than two of them.
            Assert.Equal(new[] { Start.AddHours(-1), Start.AddMinutes(60), End.AddHours(1), Start.AddMinutes(15) }, entries.Select(e => e.DateTimeAlarmRaised));
            // Warning to alarm is no crossing; the alarm raised at 11:00 is left open by the
            // warning, so the clearance from the warning after the end stands alone, and it does
            // not close the next data set's alarm.
            Assert.Equal(new DateTime?[] { Start.AddMinutes(30), null, null, Start.AddMinutes(45) }, entries.Select(e => e.DateTimeAlarmCleared));
            // Raised at 09:00 and cleared at 10:30, so 90 minutes; the points at 09:30 and 10:10
            // fall inside it and give 2, while the one at 10:40 does not.
            Assert.Equal(TimeSpan.FromMinutes(90), entries[0].Duration);
            Assert.Equal(2, entries[0].SampleCount);
            // The entry cleared through the fault state keeps Alarm, the status it was raised
            // with.
            Assert.Equal(AlarmStatusID.Alarm, entries[3].Status);
        }

        [Fact]
        public void AlarmReportCountsTheSamplesOfADataSetsOnlyAlarm()
        {
            int ds = AddDataSet(42, DataTypes.Temperature);
            AddAlarmLog(ds, Start.AddMinutes(30), AlarmStatusID.Alarm, AlarmStatusID.Normal);
            AddPoint(ds, 90, Start.AddMinutes(40));
            AddPoint(ds, 91, Start.AddMinutes(50));

            // The only alarm is raised at 10:30 and never cleared, so its clear time is null and
            // both later points, at 10:40 and 10:50, are counted.
            var entry = Assert.Single(new AlarmTransform(DatabaseServices.DB.Main).AlarmLogEntries(Start, End, new[] { 42 }));
            Assert.Null(entry.DateTimeAlarmCleared);
            Assert.Equal(2, entry.SampleCount);
        }

        [Fact]
        public void HistoricRecordsMergeTypesByTimeAndTakeTheStatusOfTheirAlarmWindow()
        {
            int temp = AddDataSet(41, DataTypes.Temperature), rh = AddDataSet(41, DataTypes.RelativeHumidity);
            // A Normal row two hours before Start gives the temperature set a status going into
            // the range.
            AddAlarmLog(temp, Start.AddHours(-2), AlarmStatusID.Normal, AlarmStatusID.None);
            AddAlarmLog(temp, Start.AddMinutes(30), AlarmStatusID.Alarm, AlarmStatusID.Normal);
            AddAlarmLog(temp, End.AddHours(1), AlarmStatusID.Normal, AlarmStatusID.Alarm);
            // Temperature at 10:10, 10:30 and 10:50, humidity at 10:10 and 10:50: three distinct
            // times, merged into three rows.
            AddPoint(temp, 21, Start.AddMinutes(10));
            AddPoint(temp, 35, Start.AddMinutes(30));
            AddPoint(temp, 36, Start.AddMinutes(50));
            AddPoint(rh, 45, Start.AddMinutes(10));
            AddPoint(rh, 46, Start.AddMinutes(50));

            var transform = new HistoricRecordsTransform(DatabaseServices.DB.Main);
            // The types in the order given become channel1 (temperature) and channel2 (humidity).
            var rows = transform.GetRecords(Start, End, 41, new[] { DataTypes.Temperature.TypeString, DataTypes.RelativeHumidity.TypeString })
                .OrderBy(r => r.TimeStamp).ToList();

            Assert.Equal(3, rows.Count);
            Assert.Equal(new float[] { 21, 45 }, new[] { rows[0].channel1.Value, rows[0].channel2.Value });
            // Humidity has no point at 10:30, so that row's channel2 is null.
            Assert.Null(rows[1].channel2);
            // 10:10 is before the 10:30 raise; 10:30 and 10:50 lie in the alarm window, which
            // closes only at End plus one hour.
            Assert.Equal(new[] { "N", "A", "A" }, rows.Select(r => r.channel1.StatusText));
            // The record at the alarm's own time is its first; the others are not.
            Assert.Equal(new[] { false, true, false }, rows.Select(r => r.channel1.IsFirstAlarm));
            Assert.True(rows[2].channel1.InAlarm && !rows[2].channel1.InFault);
            // With no alarm logs, records keep the status None.
            Assert.Equal("~", rows[0].channel2.StatusText);

            // A fifth data type has no channel and is dropped.
            var fifth = transform.GetRecords(Start, End, 41, new[] { "X1", "X2", "X3", "X4", DataTypes.Temperature.TypeString }).ToList();
            Assert.Equal(3, fifth.Count);
            // The rows come from the three temperature times, but every channel is null because
            // temperature was the fifth type.
            Assert.All(fifth, r => Assert.Null(r.channel1 ?? r.channel2 ?? r.channel3 ?? r.channel4));
        }

        [Fact]
        public void SensorsAreFormattedByModel()
        {
            // Sensor 42 of one model and sensor -1 of another, both with last download at Start.
            Sql("INSERT INTO sensor (id, model, name, last_download, flow_rate, flow_rate_units, firmware_version, cal_due_date) VALUES (42, 'ApexZ3', 'Apex', " + Time(Start) + ", 2.5, 'LPM', '10203', '2025-01-01')");
            Sql("INSERT INTO sensor (id, model, name, last_download, flow_rate, flow_rate_units, firmware_version, cal_due_date) VALUES (-1, 'Star', 'Counter', " + Time(Start) + ", 1, 'CFM', '215', NULL)");

            var sensors = new ExpressConfig(DatabaseServices.DB.Main).GetSensors().ToDictionary(s => s.Name);

            // Firmware is formatted by model: 10203 becomes 1.02.03 for one model, and 215 becomes
            // 2.15 for the other.
            Assert.Equal("1.02.03", sensors["Apex"].Firmware);
            Assert.Equal("2.15", sensors["Counter"].Firmware);
            // Flow rate with one decimal in the current culture, followed by its units.
            Assert.Equal(2.5.ToString("F1") + " LPM", sensors["Apex"].FlowRate);
            // The id zero-padded to nine digits.
            Assert.Equal("000000042", sensors["Apex"].SerialNumber);
            // -1 read as an unsigned 32-bit number is 4294967295.
            Assert.Equal("4294967295", sensors["Counter"].SerialNumber);
            // The sensor whose calibration date is NULL shows this text in place of a date.
            Assert.Equal("Not Supported", sensors["Counter"].CalDueDate);
            Assert.Equal(Start, sensors["Apex"].LastDownload);
        }
    }
}
