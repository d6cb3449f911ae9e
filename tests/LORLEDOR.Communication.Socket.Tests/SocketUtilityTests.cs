/*
 * Checks how SocketUtility turns raw firmware objects into driver structures. Sample builds a
 * SimplifiedSample whose sample, channel and alarm parameters sit either in a preset or in a
 * certification. The theory checks that both sources give the same DeviceRecord. The second test
 * checks that GetStatusDictionary files each status member under its own key, with null for
 * sections that were not set.
 */
using System;
using System.Collections.Generic;
using System.Linq;
using ApexZDriver.Instrument.Components;
using ApexZDriver.v200.Concretes;
using LORLEDOR.Communication.Socket;
using Xunit;

namespace LORLEDOR.Communication.Socket.Tests
{
    public class SocketUtilityTests
    {
        /// <summary>
        /// When fromPreset is true the parameters sit in the preset and certification is null, and
        /// the other way round otherwise, so the converter has to read whichever one is present.
        /// The second channel is disabled and the second analog reading is null.
        /// </summary>
        private static SimplifiedSample Sample(bool fromPreset)
        {
            var sampleParam = new SampleParam { sampleTime = 60, sampleCycles = 2, sampleDelay = 5, sampleHold = 3 };
            var channelParam = new ChannelParam { channelMax = 3, channelEnable = new List<bool> { true, false, true } };
            var alarmParam = new AlarmParam
            {
                alarmHighEnable = new List<bool> { true, true, true }, alarmHighThreshold = new List<int> { 100, 50, 10 },
                alarmLowEnable = new List<bool> { false, false, false }, alarmLowThreshold = new List<int> { 0, 1, 2 },
                warningHighEnable = new List<bool> { true, true, true }, warningHighThreshold = new List<int> { 80, 40, 8 },
                warningLowEnable = new List<bool> { false, false, false }, warningLowThreshold = new List<int> { 0, 0, 0 },
            };
            return new SimplifiedSample
            {
                timestamp = new DateTime(2024, 5, 1, 10, 0, 0, DateTimeKind.Utc),
                preset = fromPreset ? new Preset { presetNumber = 0, sampleParam = sampleParam, channelParam = channelParam, alarmParam = alarmParam } : null,
                certification = fromPreset ? null : new Certification { sampleParam = sampleParam, channelParam = channelParam, alarmParam = alarmParam },
                location = new Location { locationNumber = 4, name = "Fill line" },
                channelLabels = new List<string> { "0.3", "0.5", "5.0" },
                channelData = new List<long> { 120, 60, 3 },
                analogLabels = new List<string> { "Temp", "RH" },
                analogData = new List<double?> { 21.5, null },
                validAnalogs = new List<bool> { true, true },
                recordStatus = new RecordStatus { alarm = true },
            };
        }

        [Theory]
        [InlineData(true)]
        [InlineData(false)]
        public void DeviceRecordFromSample_CarriesChannelsSettingsAndStatus(bool fromPreset)
        {
            // Instance is the shared SocketUtility used by both tests.
            var record = SocketUtility.Instance.GetDeviceRecordFromRaw(Sample(fromPreset));

            Assert.Equal(4, record.Location);
            // The UTC time stamp comes back converted to local time inside a DateTimeOffset.
            Assert.Equal(new DateTimeOffset(new DateTime(2024, 5, 1, 10, 0, 0, DateTimeKind.Utc).ToLocalTime()), record.TimeStamp);
            // Sample time, hold and delay come from sampleTime, sampleHold and sampleDelay: 60, 3
            // and 5.
            Assert.Equal(60u, record.SampleTime);
            Assert.Equal(3, (int)record.InstrumentSettings.HoldTime);
            Assert.Equal(5, (int)record.InstrumentSettings.InitialDelay);
            // Three particle channels and the one analog channel that has a reading.
            Assert.Equal(new[] { "0.3", "0.5", "5.0", "Temp" }, record.Channels.Select(c => c.Label));
            // Index 1 takes channelEnable[1] = false and alarmHighThreshold[1] = 50, and its name
            // counts from 1 padded to three digits: 002.
            var second = record.Channels[1];
            Assert.Equal("60", second.Value);
            Assert.False(second.Settings.Enabled);
            Assert.Equal(50.0, second.Settings.ThresholdHigh);
            Assert.Equal("Particle Channel 002", second.Settings.Name);
            // The analog channel at index 3 is numbered 004, so the count continues after the
            // three particle channels. Its "Temp" label comes with units "C".
            var analog = record.Channels[3];
            Assert.Equal("Analog", analog.ChannelType);
            Assert.Equal("C", analog.Settings.Units);
            Assert.Equal("Analog Channel 004", analog.Settings.Name);
            Assert.Contains(new KeyValuePair<string, bool>("alarm", true), record.InstrumentStatus.StatusList);
            // The alarm flag in recordStatus shows up both in the instrument's StatusList and in
            // each channel's FaultList.
            Assert.Equal(new[] { "alarm" }, second.FaultList);
        }

        [Fact]
        public void StatusDictionary_ReportsEachFieldFromItsOwnMember()
        {
            // Only some members are set; flowStatus and the wifi status are left out on purpose.
            var status = new Status
            {
                time = new DateTimeOffset(2024, 5, 1, 12, 0, 0, TimeSpan.Zero),
                runningState = "SAMPLING",
                laserStatus = new LaserStatus { laserPower = 95, laserCurrent = 60, laserSupply = 5 },
                commStatus = new CommStatus { ethernet = new NetworkStatus { connected = true, ip = "127.0.0.1" } },
                instrumentStatus = new InstrumentStatus
                {
                    laserError = new LaserError { all = true, laserCurrent = false, laserPower = true, laserSupply = false, laserLife = true },
                },
            };

            var dictionary = SocketUtility.Instance.GetStatusDictionary(status);

            Assert.Equal("SAMPLING", dictionary["runningState"]);
            // The integer laserPower of 95 is read back as the double 95.0.
            Assert.Equal(95.0, ((Dictionary<string, object>)dictionary["LaserStatus"])["laserPower"]);
            var comm = (Dictionary<string, object>)dictionary["ComStatus"];
            Assert.Equal("127.0.0.1", ((Dictionary<string, object>)comm["ethernet"])["ip"]);
            // Unset sections appear as keys holding null rather than as missing keys; a missing
            // key would make the indexer throw KeyNotFoundException.
            Assert.Null(comm["wifi"]);
            Assert.Null(dictionary["FlowStatus"]);
            // The laser error flags alternate, so a member reported under the wrong key would flip
            // at least one assertion.
            var laserError = (Dictionary<string, dynamic>)((Dictionary<string, object>)dictionary["InstrumentStatus"])["laserError"];
            Assert.False((bool)laserError["laserCurrent"]);
            Assert.True((bool)laserError["laserPower"]);
            Assert.False((bool)laserError["laserSupply"]);
            Assert.True((bool)laserError["laserLife"]);
        }
    }
}
