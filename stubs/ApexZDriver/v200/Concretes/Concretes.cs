// Stands in for the ApexZ driver library: the second-generation (2.x firmware) records.
using System;
using System.Collections.Generic;
using ApexZDriver.Instrument.Components;

namespace ApexZDriver.v200.Concretes
{
    public class Calibration : CalibrationBase
    {
    }

    public class Status : StatusBase
    {
    }

    /// <summary>
    /// A named set of sampling, channel and alarm parameters.
    /// </summary>
    public class Preset
    {
        public int id { get; set; }
        public int presetNumber { get; set; }
        public string name { get; set; }
        public SampleParam sampleParam { get; set; }
        public ChannelParam channelParam { get; set; }
        public AlarmParam alarmParam { get; set; }
    }

    /// <summary>
    /// The parameters a certification run samples with.
    /// </summary>
    public class Certification
    {
        public int id { get; set; }
        public string name { get; set; }
        public string standard { get; set; }
        public SampleParam sampleParam { get; set; }
        public ChannelParam channelParam { get; set; }
        public AlarmParam alarmParam { get; set; }
    }

    /// <summary>
    /// A group of locations.
    /// </summary>
    public class Group
    {
        public int id { get; set; }
        public int groupNumber { get; set; }
        public string Name { get; set; }
        public IList<int> locations { get; set; }
    }

    public class Location
    {
        public int id { get; set; }
        public int locationNumber { get; set; }
        public string name { get; set; }
        public string type { get; set; }
    }

    /// <summary>
    /// A sequence of locations, each sampled with a preset.
    /// </summary>
    public class Recipe
    {
        public int id { get; set; }
        public int recipeNumber { get; set; }
        public string name { get; set; }
        public IList<RecipeStep> steps { get; set; }
    }

    public class RecipeStep
    {
        public int locationNumber { get; set; }
        public int presetNumber { get; set; }
    }

    public class CurrentSettings
    {
        public Preset CurrentPreset { get; set; }
        public Location CurrentLocation { get; set; }
        public Group CurrentGroup { get; set; }
        public string CurrentBatch { get; set; }
        public Certification CurrentCertification { get; set; }
        public Recipe CurrentRecipe { get; set; }
    }

    public class SimplifiedSample
    {
        public DateTime timestamp { get; set; }
        public Preset preset { get; set; }
        public Certification certification { get; set; }
        public Location location { get; set; }
        public Group group { get; set; }
        public Recipe recipe { get; set; }
        public string batch { get; set; }
        public IList<string> channelLabels { get; set; }
        public IList<long> channelData { get; set; }
        public IList<string> analogLabels { get; set; }
        public IList<double?> analogData { get; set; }
        public IList<bool> validAnalogs { get; set; }
        public RecordStatus recordStatus { get; set; }
    }

    /// <summary>
    /// One entry of the instrument's audit trail.
    /// </summary>
    public class AuditTrail
    {
        public int id { get; set; }
        public DateTime timestamp { get; set; }
        public string user { get; set; }
        public string action { get; set; }
        public string description { get; set; }
    }

    public class User
    {
        public int userNumber { get; set; }
        public string userName { get; set; }
        public string password { get; set; }
        /// <summary>
        /// 0 administrator, 1 power user, 2 operator.
        /// </summary>
        public int level { get; set; }
        public string firstName { get; set; }
        public string lastName { get; set; }
        public bool enabled { get; set; } = true;
    }
}

namespace ApexZDriver.v200.Concretes.DataDownload
{
    /// <summary>
    /// Samples downloaded from (or read from a file of) a second-generation instrument, with what
    /// they were measured by.
    /// </summary>
    public class BulkDataRecords
    {
        public IList<SimplifiedSample> DataRecords { get; set; }
        public Calibration Calibration { get; set; }
        public string Firmware { get; set; }
        public bool IncludeDisableChannels { get; set; }
    }

    /// <summary>
    /// How many buffered samples a location holds, and from when to when.
    /// </summary>
    public class LocationDataStats
    {
        public Location location { get; set; }
        public Group group { get; set; }
        public Recipe recipe { get; set; }
        public int count { get; set; }
        public DateTime firstRecord { get; set; }
        public DateTime lastRecord { get; set; }
    }
}
