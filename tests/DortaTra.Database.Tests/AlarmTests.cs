/*
 * Drives alarm evaluation against the shared database fixture. AddTrigger registers an enabled
 * data-limits trigger with alarm and warning bands on one location, and Writer builds a continuous
 * writer on channel 1. Evaluate writes one point and runs the non-public UpdateAlarmStatusFor on
 * that data set's current data, then reads its status from DataSetStatuses. The first test checks
 * when a trigger applies. The second walks values through the bands, reads the alarm_log rows and
 * the unacked list back, computes the system status, and acknowledges one entry before reading
 * that acknowledgement back.
 */
using System;
using System.Data;
using System.Linq;
using System.Reflection;
using DortaTra.Database.Alarming;
using DortaTra.Database.Database;
using DortaTra.Database.DataSets;
using DortaTra.Database.Statuses;
using DortaTra.DataStructures.Alarming;
using DortaTra.DataStructures.DataSets;
using Xunit;

namespace DortaTra.Database.Tests
{
    /// <summary>
    /// The free trial does not license alarm triggers (option 13), so AlarmServices does not
    /// evaluate written data by itself; these tests call the evaluation it would run once
    /// licensed (UpdateAlarmStatusFor, UpdateSystemAlarmStatus) directly.
    /// </summary>
    [Collection("Database")]
    public class AlarmTests
    {
        /// <summary>
        /// These IDs differ from those used by DataSetTests (501 and 20), which shares the same
        /// database.
        /// </summary>
        const int Instrument = 601, Location = 31;
        static readonly DateTime T0 = new DateTime(2024, 4, 1, 8, 0, 0);

        public AlarmTests(DatabaseFixture db) { }

        /// <summary>
        /// Calls a non-public static AlarmServices method by name; args become its parameters, and
        /// any exception it throws arrives wrapped in a TargetInvocationException.
        /// </summary>
        static void Call(string sMethod, params object[] args)
        {
            typeof(AlarmServices).GetMethod(sMethod, BindingFlags.NonPublic | BindingFlags.Static).Invoke(null, args);
        }

        /// <summary>
        /// Alarm above 80 or below 10, warning above 70 or below 20; Add returns true when the
        /// trigger is accepted.
        /// </summary>
        static ConfigAlarmTrigger AddTrigger(string sName, int iLocation, Units units)
        {
            var trigger = new ConfigAlarmTrigger(AlarmTriggerTypes.DataLimits) { Name = sName, Enabled = true, Units = units };
            trigger.Limits[AlarmLimitTypes.AlarmHigh].Enabled = true;
            trigger.Limits[AlarmLimitTypes.AlarmHigh].Value = 80;
            trigger.Limits[AlarmLimitTypes.WarningHigh].Enabled = true;
            trigger.Limits[AlarmLimitTypes.WarningHigh].Value = 70;
            trigger.Limits[AlarmLimitTypes.WarningLow].Enabled = true;
            trigger.Limits[AlarmLimitTypes.WarningLow].Value = 20;
            trigger.Limits[AlarmLimitTypes.AlarmLow].Enabled = true;
            trigger.Limits[AlarmLimitTypes.AlarmLow].Value = 10;
            trigger.Locations.Add(new ConfigAlarmTriggerSourceLocation(iLocation));
            Assert.True(AlarmServices.AlarmTriggers.Add(trigger));
            return trigger;
        }

        /// <summary>
        /// Continuous collection is required for a trigger to apply, as the first test shows.
        /// </summary>
        static DataSetWriter Writer(int iLocation, DataType type, Units units)
        {
            return new DataSetWriter
            {
                InstrumentID = Instrument, LocationID = iLocation, InstrumentChannel = 1, DataType = type,
                Units = units, DataCollectionType = DataCollectionTypes.Continuous
            };
        }

        static AlarmStatus Evaluate(DataSetWriter writer, double dValue, DateTime dt, StatusBits bits = StatusBits.None)
        {
            // The write updates the data set's current data, which the evaluation then reads.
            writer.WriteDataPoint(new DataPoint(dValue, dt, new Status(bits)));
            CurrentData data = writer.GetOrCreateCurrentDataObject();
            Call("UpdateAlarmStatusFor", data);
            return AlarmServices.DataSetStatuses[data.Config.DataSetID].AlarmStatus;
        }

        [Fact]
        public void ATriggerAppliesWhenEnabledContinuousMatchingAndConvertible()
        {
            ConfigAlarmTrigger trigger = AddTrigger("Applies", Location, UnitTypes.Fahrenheit);
            DataSetWriter writer = Writer(Location, DataTypes.Temperature, UnitTypes.Celsius);
            writer.WriteDataPoint(new DataPoint(20, T0, new Status(StatusBits.None)));
            ConfigDataSet cfg = writer.GetOrCreateCurrentDataObject().Config;

            // A Fahrenheit trigger applies to Celsius data because the units convert; Percent data
            // does not.
            Assert.True(AlarmServices.DoesAlarmTriggerApply(trigger, cfg, UnitTypes.Celsius));
            Assert.False(AlarmServices.DoesAlarmTriggerApply(trigger, cfg, UnitTypes.Percent));
            // A data set ID far from the real one does not match the trigger.
            Assert.False(AlarmServices.DoesAlarmTriggerApply(trigger, DataSetServices.Items.GetByParameters(Instrument, Location, 1, DataTypes.Temperature).DataSetID + 100000));

            DataSetWriter other = Writer(Location + 1, DataTypes.Temperature, UnitTypes.Celsius);
            other.WriteDataPoint(new DataPoint(20, T0, new Status(StatusBits.None)));
            // A location outside the trigger's Locations list is not covered.
            Assert.False(AlarmServices.DoesAlarmTriggerApply(trigger, other.GetOrCreateCurrentDataObject().Config, UnitTypes.Celsius));

            trigger.Enabled = false;
            Assert.False(AlarmServices.DoesAlarmTriggerApply(trigger, cfg, UnitTypes.Celsius));
            trigger.Enabled = true;

            // Once the data set is written as downloaded, the same configuration no longer meets
            // the trigger.
            writer.DataCollectionType = DataCollectionTypes.Downloaded;
            writer.WriteStatus(DataCollectionState.Sampling, T0.AddSeconds(1));
            Assert.False(AlarmServices.DoesAlarmTriggerApply(trigger, cfg, UnitTypes.Celsius));
            // Removal by ID returns true when the trigger is found.
            Assert.True(AlarmServices.AlarmTriggers.Remove(trigger.AlarmTriggerID));
        }

        [Fact]
        public void StatusesFollowTheLimitsAreLoggedAcknowledgedAndTheSystemTakesTheWorst()
        {
            // Flow, a type that bad-flow statuses apply to.
            ConfigAlarmTrigger trigger = AddTrigger("Limits", Location + 5, UnitTypes.CubicFeetPerMinute);
            DataSetWriter writer = Writer(Location + 5, DataTypes.FlowRate, UnitTypes.CubicFeetPerMinute);

            // 50 lies inside all bands; 75 is above 70; 85 is above 80; 15 is below 20; 5 is below
            // 10.
            Assert.Equal(AlarmStatuses.Normal, Evaluate(writer, 50, T0));
            Assert.Equal(AlarmStatuses.Warning, Evaluate(writer, 75, T0.AddMinutes(1)));
            Assert.Equal(AlarmStatuses.Alarm, Evaluate(writer, 85, T0.AddMinutes(2)));
            Assert.Equal(AlarmStatuses.Warning, Evaluate(writer, 15, T0.AddMinutes(3)));
            Assert.Equal(AlarmStatuses.Alarm, Evaluate(writer, 5, T0.AddMinutes(4)));
            // A bad data point keeps the level and adds the fault (+40).
            AlarmStatus fault = Evaluate(writer, 85, T0.AddMinutes(5), StatusBits.BadFlow);
            Assert.Equal(AlarmStatuses.FaultAlarm, fault);
            // 85 alone is Alarm, which is 30 as an integer, and the fault adds 40: 30 + 40 = 70.
            Assert.Equal(70, fault.ToInteger());

            int iDataSetID = writer.GetOrCreateCurrentDataObject().Config.DataSetID;
            // The data set ID is an int, so the query text contains only digits.
            using (IDataReader r = DatabaseServices.DB.Main.SqlSelect("SELECT alarm_status, alarm_status_last, message FROM alarm_log WHERE data_set_id = " + iDataSetID + " ORDER BY id"))
            {
                var rows = new System.Collections.Generic.List<Tuple<int, int, string>>();
                while (r.Read()) rows.Add(Tuple.Create(r.GetInt32(0), r.GetInt32(1), r.GetString(2)));
                // One row is logged per change of status, in the order the statuses were
                // evaluated.
                Assert.Equal(new[] { 10, 20, 30, 20, 30, 70 }, rows.Select(x => x.Item1));
                // The first row records -10 as its previous status.
                Assert.Equal(-10, rows[0].Item2);
                // The third row, for 85, names the limit that was crossed.
                Assert.Contains("Alarm High", rows[2].Item3);
            }

            // Alarm and fault-alarm entries wait for an acknowledgement, in memory and in the table.
            AlarmLogEntry[] unacked = AlarmServices.UnackedAlarmLogEntries.Cast<AlarmLogEntry>().Where(x => x.DataSetID == iDataSetID).ToArray();
            // Normal and warning entries do not wait: only the two Alarm entries and the
            // FaultAlarm entry do.
            Assert.Equal(new[] { AlarmStatuses.Alarm, AlarmStatuses.Alarm, AlarmStatuses.FaultAlarm }, unacked.Select(x => x.AlarmStatus));
            AlarmLogEntry entry = unacked[0];

            // The system status is the worst level among continuous data sets, with the fault flag.
            Call("UpdateSystemAlarmStatus");
            Assert.Equal(AlarmStatuses.FaultAlarm, StatusServices.SystemStatus.AlarmStatus);

            // The acknowledgement records the user's full name, and removes the entry both from
            // the in-memory list and from alarm_log_unacked.
            AlarmAck ack = AlarmAckWriter.Write(entry, "Door was open", UserServices.Items.GetByLogin("admin"));
            Assert.Equal("Administrator", ack.EnteredBy);
            Assert.False(AlarmServices.UnackedAlarmLogEntries.Contains(entry.ID));
            using (IDataReader r = DatabaseServices.DB.Main.SqlSelect("SELECT COUNT(*) FROM alarm_log_unacked WHERE alarm_log_id = " + entry.ID))
            {
                r.Read();
                Assert.Equal(0, r.GetInt32(0));
            }

            var reader = new AlarmAckReader();
            // The range T0 to T0 + 1 h covers every alarm written, from T0 to T0 + 5 min.
            Assert.True(reader.SetTimeRange(T0, T0.AddHours(1)));
            Assert.True(reader.Load());
            AlarmAckHistory history = reader.AckHistories.GetByAlarmEntryID(entry.ID);
            Assert.Equal(1, history.Count);
            Assert.Equal("Door was open", history[0].Message);
            // AlarmedOn carries the acknowledged entry's timestamp.
            Assert.Equal(entry.TimeStamp, history[0].AlarmedOn);
            Assert.Equal(iDataSetID, history[0].DataSetID);
        }
    }
}
