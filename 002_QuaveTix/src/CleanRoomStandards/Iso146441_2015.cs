/*
 * Adjusts the ISO 14644-1 rules for the 2015 option. It trims the inherited alarm table and
 * narrows the grade and room-status choices by the calibration's channel labels and the chosen
 * grade. It fixes the maximum area at 37000 m² and replaces the square-root location rule with a
 * lookup table.
 */
using ApexZDriver.v101.Concretes;
using System;
using System.Collections.Generic;
using System.Linq;
using static QuaveTix.CleanRoomStandards.Units;

using Calibration = ApexZDriver.v101.Concretes.Calibration;

namespace QuaveTix.CleanRoomStandards
{
    public class Iso146441_2015 : Iso146441
    {
        private readonly Dictionary<string, Dictionary<string, double>> alarmLimits;

        public Iso146441_2015(Recipe recipe, Calibration calibration) : base(recipe, calibration)
        {
            // base.AlarmLimits returns the parent's dictionary itself, not a copy, so these
            // removals change the one table behind both properties. Each indexer below relies on
            // the grade key existing in that table.
            this.alarmLimits = base.AlarmLimits;
            this.alarmLimits["1"].Remove("0.2");
            this.alarmLimits["2"].Remove("0.5");
            this.alarmLimits["3"].Remove("1.0");
            this.alarmLimits["5"].Remove("5.0");
        }

        public override string RoomType
        {
            get { return "ISO 14644-1: 2015"; }
        }

        public override int MinCycles
        {
            get { return 1; }
        }

        public override IEnumerable<string> RoomStatusOptions
        {
            // Grade "9" allows only in-operation; every other grade keeps the inherited statuses.
            get { return this.recipe.roomParam.classOrGrade == "9" ? new string[] { "in-operation" } : base.RoomStatusOptions; }
        }

        public override IEnumerable<string> GetClassOptions
        {
            // Grades from "2" are offered only when some channel is labelled "0.1", "0.2" or
            // "0.3"; otherwise the list starts at "3".
            get { return this.calibration.ChannelParam.ChannelLabels.FirstOrDefault(ch => ch.Equals("0.1") || ch.Equals("0.2") || ch.Equals("0.3")) != null ? base.GetClassOptions : new[] { "3", "4", "5", "6", "7", "8", "9" }; }
        }

        protected override Dictionary<string, Dictionary<string, double>> AlarmLimits
        {
            get { return this.alarmLimits; }
        }

        public override double MaxRoomArea
        {
            get
            {
                var maxRoomArea = 0d;

                if (recipe.roomParam.areaUnits != null)
                {
                    // 398264.856… ft² is 37000 m² divided by 0.092903. A null unit leaves the
                    // result at 0, and any non-null unit other than ft² gets 37000.
                    maxRoomArea = recipe.roomParam.areaUnits == FeetSquared ? 398264.8568937494 : 37000;

                    maxRoomArea = Math.Floor(maxRoomArea * 1000) / 1000;
                }

                return maxRoomArea;
            }
        }

        public override int MinSampleLocations
        {
            get
            {
                var area = recipe.roomParam.area;
                var areaUnits = recipe.roomParam.areaUnits;

                var result = double.NaN;

                // Create a lookup for the <= 1000m² requiremnt
                var lookup = new[] { 2, 4, 6, 8, 10, 24, 28, 32, 36, 52, 56, 64, 68, 72, 76, 104, 108, 116, 148, 156, 192, 232, 276, 352, 436, 636, 1000 };

                if (areaUnits == FeetSquared)
                {
                    area = area * 0.092903;
                }

                if (area <= 1000)
                {
                    // Areas up to 1000 m² take the 1-based position of the first lookup entry not
                    // below the area: 30 m² first fits 32, the eighth entry, so 8 locations.
                    for (int i = 0; i < lookup.Length; i++)
                    {
                        if (area <= lookup[i])
                        {
                            result = i + 1;
                            break;
                        }
                    }
                }
                else
                {
                    // Above 1000 m² the rule is 27 locations per 1000 m², rounded up unless the
                    // fraction is at most 0.001, so 1500 m² gives 40.5 and then 41.
                    result = 27 * (area / 1000);
                    result = result % 1 > 0.001 ? Math.Ceiling(result) : Math.Floor(result);
                }


                return (int)result;
            }
        }
    }
}
