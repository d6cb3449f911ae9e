// Stands in for the ApexZ driver library: the first-generation (1.x firmware) records.
using System;
using System.Collections.Generic;
using ApexZDriver.Instrument.Components;

namespace ApexZDriver.v101.Concretes
{
    public class Calibration : CalibrationBase
    {
    }

    public class Status : StatusBase
    {
    }

    public class Recipe
    {
        public int id { get; set; }
        public int recipeNumber { get; set; }
        public string name { get; set; }
        public SampleParam sampleParam { get; set; }
        public ParticleParam particleParam { get; set; }
    }

    public class Room
    {
        public int Id { get; set; }
        public int roomNumber { get; set; }
        public string name { get; set; }
        public double area { get; set; }
        public string areaUnits { get; set; }
        public string classOrGrade { get; set; }
        public string airflow { get; set; }
        public string roomStatus { get; set; }
        public string roomType { get; set; }
    }

    public class Location
    {
        public int id { get; set; }
        public int locationNumber { get; set; }
        public string name { get; set; }
        public string type { get; set; }
        public int roomNumber { get; set; }
    }

    public class CurrentSettings
    {
        public Recipe CurrentRecipe { get; set; }
        public Room CurrentRoom { get; set; }
        public Location CurrentLocation { get; set; }
        public string CurrentBatch { get; set; }
    }

    public class SimplifiedSample
    {
        public DateTime timestamp { get; set; }
        public Recipe recipe { get; set; }
        public Room room { get; set; }
        public Location location { get; set; }
        public string batch { get; set; }
        public IList<string> channelLabels { get; set; }
        public IList<long> channelData { get; set; }
        public IList<string> analogLabels { get; set; }
        public IList<double?> analogData { get; set; }
        public IList<bool> validAnalogs { get; set; }
        public RecordStatus recordStatus { get; set; }
    }
}
