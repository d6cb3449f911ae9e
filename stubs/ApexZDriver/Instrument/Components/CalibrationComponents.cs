// Stands in for the ApexZ driver library: the calibration record's parts, shared by every firmware
// generation.
using System;
using System.Collections.Generic;

namespace ApexZDriver.Instrument.Components
{
    public abstract class CalibrationBase
    {
        public DateTime CalAt { get; set; }
        public DateTime DueAt { get; set; }
        public CalibrationInstrumentParam InstrumentParam { get; set; }
        public CalibrationFlowParam FlowParam { get; set; }
        public ApexZDriver.v200.Concretes.CalibrationChannelParam ChannelParam { get; set; }
    }

    public class CalibrationInstrumentParam
    {
        public string Model { get; set; }
        public string Type { get; set; }
        public string SerialNumber { get; set; }
        public string SensorNumber { get; set; }
    }

    public class CalibrationFlowParam
    {
        public double FlowRate { get; set; }
        public string FlowRateUnits { get; set; }
    }
}

namespace ApexZDriver.v200.Concretes
{
    /// <summary>
    /// The calibrated channels (every generation reports them alike).
    /// </summary>
    public class CalibrationChannelParam
    {
        public IList<string> ChannelLabels { get; set; }
        /// <summary>
        /// The number of calibrated channels.
        /// </summary>
        public int ChannelMax => ChannelLabels?.Count ?? 0;
        public IList<int> ChannelThreshold { get; set; }
        public int PwdChannel { get; set; }
        public bool PwdEnable { get; set; }
        public int PwdValue { get; set; }
    }
}
