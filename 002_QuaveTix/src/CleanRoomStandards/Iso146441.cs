/*
 * Supplies the class rules for the ISO 14644-1 (1999) option. It provides an alarm-limit table
 * keyed by grade and channel label, the grade choices, a fixed maximum room area, a square-root
 * rule for sample locations, the cycle count that follows from it, and a minimum sample volume.
 * Areas are worked in m², and a room given in ft² is converted first. Iso146441_2015 derives from
 * this class and trims this same table.
 */
using ApexZDriver.v101.Concretes;
using System;
using System.Collections.Generic;
using static QuaveTix.CleanRoomStandards.Units;


namespace QuaveTix.CleanRoomStandards
{
    public class Iso146441 : CertBase
    {
        public Iso146441(Recipe recipe, Calibration calibration) : base(recipe, calibration)
        {
            // Grades "1" to "9": the lower grades cover the small channel labels, and grades 7 to
            // 9 have only "0.5", "1.0" and "5.0".
            this.AlarmLimits = new Dictionary<string, Dictionary<string, double>>() {
                { "1", new Dictionary<string, double>()
                {
                    { "0.1", 10.0 },
                    { "0.2", 2.00 },

                }},
                { "2", new Dictionary<string, double>()
                {
                    { "0.1", 100.0 },
                    { "0.2", 24.0 },
                    { "0.3", 10.0 },
                    { "0.5", 4.0 },

                }},
                { "3", new Dictionary<string, double>()
                {
                    { "0.1", 1000.0 },
                    { "0.2", 237.0 },
                    { "0.3", 102.0 },
                    { "0.5", 35.0 },
                    { "1.0", 8.0 },
                }},
                { "4", new Dictionary<string, double>()
                {
                    { "0.1", 10000.0 },
                    { "0.2", 2370.0 },
                    { "0.3", 1020.0 },
                    { "0.5", 352.0 },
                    { "1.0", 83.0 },
                }} ,
                { "5", new Dictionary<string, double>()
                {
                    { "0.1", 100000.0 },
                    { "0.2", 23700.0 },
                    { "0.3", 10200.00 },
                    { "0.5", 3520.0 },
                    { "1.0", 832.0 },
                    { "5.0", 29.0 },

                }},
                { "6", new Dictionary<string, double>()
                {
                    { "0.1", 1000000.0 },
                    { "0.2", 237000.0 },
                    { "0.3", 102000.0 },
                    { "0.5", 35200.0 },
                    { "1.0", 8320.0 },
                    { "5.0", 293.0 },
                }},
                { "7",  new Dictionary<string, double>()
                {
                    { "0.5", 352000.0 },
                    { "1.0", 83200.0 },
                    { "5.0", 2930.0 },
                } },
                { "8",  new Dictionary<string, double>()
                {
                    { "0.5", 3520000.0 },
                    { "1.0", 832000.0 },
                    { "5.0", 29300.0 },
                } },
                { "9",  new Dictionary<string, double>()
                {
                    { "0.5", 35200000.0 },
                    { "1.0", 8320000.0 },
                    { "5.0", 293000.0 },
                } },
            };
        }

        public override string RoomType
        {
            get { return "ISO 14644-1: 1999"; }
        }

        public override IEnumerable<string> GetClassOptions
        {
            get { return new[] { "2", "3", "4", "5", "6", "7", "8", "9" }; }
        }

        public override int MinCycles
        {
            // A single sample location needs 3 cycles; any other count needs 1.
            get { return this.MinSampleLocations != 1 ? 1 : 3; }
        }

        public override double MaxRoomArea
        {
            get
            {
                // The fixed limit is held in m² and divided by the conversion factor only for ft².
                // Any other unit, null included, keeps the m² value.
                var maxRoomArea = 998001d;

                switch (recipe.roomParam.areaUnits)
                {
                    case FeetSquared:
                        maxRoomArea = maxRoomArea / 0.092903;
                        break;
                }

                // Truncates to three decimals instead of rounding.
                maxRoomArea = Math.Floor(maxRoomArea * 1000) / 1000;

                return maxRoomArea;
            }
        }
        
        public override int MinSampleLocations
        {
            get
            {
                var area = recipe.roomParam.area;

                if (recipe.roomParam.areaUnits == FeetSquared)
                {
                    area = area * 0.092903;
                }
                // Takes the square root of the m² area, at least 1, and rounds it to three
                // decimals before the ceiling so near-integers don't round up. For example, 30 m²
                // gives √30 ≈ 5.477, so 6 locations, while 16.0001 m² gives 4.0000125, which
                // rounds to 4.000 and so gives 4 locations.
                return (int)Math.Ceiling(Math.Round(Math.Max(Math.Sqrt(area), 1.0), 3));
            }
        }

        protected override Dictionary<string, Dictionary<string, double>> AlarmLimits { get; }

        protected override int SampleTimeFloor
        {
            // Fixed at 60, where Fed209E returns 0.
            get { return 60; }
        }

        //ISO says for an until sample, the sudgested volume is
        //where C =  concParam.concentrationLimit
        //(20/C) * 1000
        protected override double CalculateMinSampleVolume()
        {
            var classLimit = this.CalculateConcentrationLimit();

            // Computes 20 / limit × 1000, never below 2. A limit of 3520 gives about 5.68; a limit
            // of 35200 gives about 0.57, which is raised to 2.
            return Math.Max(20 / classLimit * 1000, 2);
        }

        protected override string GetGradeLookup()
        {
            return this.recipe.roomParam.classOrGrade;
        }
    }
}
