// Stands in for the ApexZ driver library: the sampling, channel and alarm parameters that recipes,
// presets and certifications carry.
using System.Collections.Generic;

namespace ApexZDriver.Instrument.Components
{
    public class SampleParam
    {
        public int sampleTime { get; set; }
        public int sampleDelay { get; set; }
        public int sampleHold { get; set; }
        public int sampleCycles { get; set; }
        public string sampleMode { get; set; }
        public string sampleVolumeUnits { get; set; }
    }

    /// <summary>
    /// Alarm limits per channel: enables and thresholds (counts).
    /// </summary>
    public class AlarmParam
    {
        public IList<bool> alarmHighEnable { get; set; }
        public IList<int> alarmHighThreshold { get; set; }
        public IList<bool> alarmLowEnable { get; set; }
        public IList<int> alarmLowThreshold { get; set; }
        public IList<bool> warningHighEnable { get; set; }
        public IList<int> warningHighThreshold { get; set; }
        public IList<bool> warningLowEnable { get; set; }
        public IList<int> warningLowThreshold { get; set; }
    }

    /// <summary>
    /// First-generation recipes hold the channel set-up and the alarm limits in one group.
    /// </summary>
    public class ParticleParam : AlarmParam
    {
        public int channelMax { get; set; }
        public IList<bool> channelEnable { get; set; }
    }

    public class ChannelParam
    {
        public int channelMax { get; set; }
        public IList<bool> channelEnable { get; set; }
    }
}
