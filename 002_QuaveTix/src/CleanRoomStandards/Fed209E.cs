/*
 * Supplies the class rules for certifying a room under the FED 209E option. It provides a
 * per-class alarm-limit table; the class, airflow, room-status and unit choices; and area-based
 * values: the largest allowed room, the minimum numbers of sample locations and cycles, and the
 * minimum sample volume. Every rule reads the room parameters of the recipe given to the
 * constructor, so results follow that recipe as it changes. GetGradeLookup returns the raw class
 * string, which matches the outer keys of AlarmLimits.
 */
using ApexZDriver.v101.Concretes;
using System;
using System.Collections.Generic;
using static QuaveTix.CleanRoomStandards.Units;


namespace QuaveTix.CleanRoomStandards
{
    public class Fed209E : CertBase
    {
        public Fed209E(Recipe recipe, Calibration calibration) : base(recipe, calibration)
        {
            // Outer keys are class strings and inner keys are channel labels. Each class lists
            // only some labels, so class "1000", for example, has no "0.1" or "0.3" entry.
            this.AlarmLimits = new Dictionary<string, Dictionary<string, double>>() {
                { "1", new Dictionary<string, double>()
                {
                    { "0.1", 35.0 },
                    { "0.2", 7.5 },
                    { "0.3", 3.0 },
                    { "0.5", 1.0 }
                }},
                { "10", new Dictionary<string, double>()
                {
                    { "0.1", 350.0 },
                    { "0.2", 75.0 },
                    { "0.3", 30.0 },
                    { "0.5", 10.0 },
                    { "0.7", 4.77 },
                    { "1.0", 2.18 },
                }},
                { "100", new Dictionary<string, double>()
                {
                    { "0.2", 750.0 },
                    { "0.3", 300.0 },
                    { "0.5", 100.0 },
                    { "0.7", 47.7 },
                    { "1.0", 21.8 },
                    { "3.0", 1.94 },
                }},
                { "1000", new Dictionary<string, double>()
                {
                    { "0.5", 1000.0 },
                    { "0.7", 477.0 },
                    { "1.0", 218.0 },
                    { "3.0", 19.4 },
                    { "5.0", 7 },
                }},
                { "10000", new Dictionary<string, double>()
                {
                    { "0.5", 10000.0 },
                    { "0.7", 4770.0 },
                    { "1.0", 2180.0 },
                    { "3.0", 194.0 },
                    { "5.0", 70.0 },
                }},
                { "100000", new Dictionary<string, double>()
                {
                    { "0.5", 100000.0 },
                    { "0.7", 47700.0 },
                    { "1.0", 21800.0 },
                    { "3.0", 1940.0 },
                    { "5.0", 700.0 },
                }}
            };
        }

        public override string RoomType
        {
            get { return "FED 209E"; }
        }

        public override double MaxRoomArea
        {
            get
            {
                var maxRoomArea = 0.0;
                // int.Parse throws on a class string that is not a plain integer, so classOrGrade
                // must hold one of the numeric class options.
                var classLevel = int.Parse(this.recipe.roomParam.classOrGrade);

                // Calculation done in ft²
                if (this.recipe.roomParam.airflow == "non-unidirectional")
                {
                    // For non-unidirectional airflow the limit is 999 × √class in ft², converted
                    // to m² when requested; class 100 gives 9990 ft², or 928.10097 m².
                    if (recipe.roomParam.areaUnits == MetersSquared)
                    {
                        maxRoomArea = 999 * Math.Sqrt(classLevel) * 0.092903;
                    }
                    else
                    {
                        maxRoomArea = 999 * Math.Sqrt(classLevel);
                    }
                }
                else
                {
                    // Unidirectional rooms get at least 24975 ft². Class 100 gives max(24975,
                    // 9990) = 24975, while class 100000 gives about 315911.
                    maxRoomArea = Math.Max(24975, 999 * Math.Sqrt(classLevel));
                    maxRoomArea = recipe.roomParam.areaUnits == MetersSquared ? maxRoomArea * 0.092903 : maxRoomArea;
                }

                // Truncates rather than rounds to three decimals, so 928.10097 becomes 928.1.
                maxRoomArea = Math.Floor(maxRoomArea * 1000) / 1000;

                return maxRoomArea;
            }
        }

        public override IEnumerable<string> GetAirflowStatusOptions
        {
            get { return new[] { "unidirectional", "non-unidirectional" }; }
        }

        public override string[] GetAllowedFlowUnits
        {
            get { return new[] { FeetCubed }; }
        }

        public override IEnumerable<string> GetClassOptions
        {
            get { return new[] { "10", "100", "1000", "10000", "100000" }; }
        }

        public override IEnumerable<string> GetRoomAreaUnitsOptions
        {
            get { return new[] { FeetSquared, MetersSquared }; }
        }

        public override int MinCycles
        {
            // Picks enough cycles for locations × cycles to reach at least 5: 2 locations give 3
            // cycles, and 5 or more give 1.
            get { return (int)Math.Ceiling(5.0 / this.MinSampleLocations); }
        }

        public override int MinSampleLocations
        {
            get
            {
                var area = recipe.roomParam.area;

                // The rules below work in ft², so an m² area is divided by the ft²-to-m² factor
                // first.
                if (recipe.roomParam.areaUnits == MetersSquared)
                {
                    area = area / 0.092903;
                }

                double sampleLocationEstimate;

                if (this.recipe.roomParam.airflow == "unidirectional")
                {
                    // Unidirectional airflow uses the smaller of area/25 and area/√class. For 1000
                    // ft² at class 100 that is min(40, 100) = 40; non-unidirectional airflow would
                    // give 100.
                    sampleLocationEstimate = Math.Min(area / 25.0, area / Math.Sqrt(Convert.ToInt32(this.recipe.roomParam.classOrGrade)));
                }
                else
                {
                    sampleLocationEstimate = area / Math.Sqrt(Convert.ToInt32(this.recipe.roomParam.classOrGrade));
                }

                // Never fewer than 2 locations. A fraction above 0.001 rounds up and a smaller one
                // is dropped, so 40.2 gives 41 but 40.0004 gives 40.
                var result = Math.Max(sampleLocationEstimate, 2.0);
                return (int)(result % 1 > 0.001 ? Math.Ceiling(result) : Math.Floor(result));
            }
        }

        public override IEnumerable<string> RoomStatusOptions
        {
            get { return new[] { "as-built", "at-rest", "in-operation" }; }
        }

        public override string CertTargetLimit
        {
            get { return FeetCubed; }
        }
        protected override Dictionary<string, Dictionary<string, double>> AlarmLimits { get; }
        protected override int SampleTimeFloor
        {
            get { return 0; }
        }

        //FedSpec says for an until sample, the sudgested volume is
        //where C =  concParam.concentrationLimit
        //(20/C)
        protected override double CalculateMinSampleVolume()
        {
            var classLimit = this.CalculateConcentrationLimit();
            // 20 divided by the concentration limit, never below 0.1. A limit of 100 gives 0.2,
            // and a limit of 1000 gives 0.02, which is raised to 0.1.
            return Math.Max(20 / classLimit, 0.1);
        }

        protected override string GetGradeLookup()
        {
            return this.recipe.roomParam.classOrGrade;
        }
    }
}
