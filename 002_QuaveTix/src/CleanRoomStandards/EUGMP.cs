/*
 * Applies EU GMP grades A to D. Grades B and C have separate tables for the at-rest and
 * in-operation room statuses, and grade D is offered only at rest. The constructor fills the table
 * that CertBase reads, and GetGradeLookup maps the recipe's grade and status to a key in it.
 * Limits are per cubic metre, and the minimum sample volume is worked out in litres with a
 * 60-second floor on the time.
 */
using ApexZDriver.v101.Concretes;
using System;
using System.Collections.Generic;
using System.Linq;

namespace QuaveTix.CleanRoomStandards
{
    public class EuGmp : Iso146441_2015
    {
        public EuGmp(Recipe recipe, Calibration calibration) : base(recipe, calibration)
        {
            // Outer keys must match GetGradeLookup output exactly, and inner keys must match the
            // calibration channel labels, such as "0.5" and "5.0".
            AlarmLimits = new Dictionary<string, Dictionary<string,double>>()
            {
                {"A", new Dictionary<string, double>(){{"0.5",3520},{"5.0",20}}},
                {"B-IO", new Dictionary<string, double>(){{"0.5",352000},{"5.0",2900}}},
                {"B-AR", new Dictionary<string, double>(){{"0.5",3520},{"5.0",29}}},
                {"C-IO", new Dictionary<string, double>(){{"0.5",3520000},{"5.0",29000}}},
                {"C-AR", new Dictionary<string, double>(){{"0.5",352000},{"5.0",2900}}},
                {"D", new Dictionary<string, double>(){{"0.5",3520000},{"5.0",29000}}},
            };
        }

        public override string RoomType => "EU GMP";

        public override string GetClassLabel => "Grade";

        public override IEnumerable<string> GetClassOptions => new string[] { "A", "B", "C", "D" };

        public override IEnumerable<string> RoomStatusOptions
        {
            get
            {
                // Depends on the current grade, which is why CertBase.ResetRecipe settles the
                // grade before the status.
                return recipe.roomParam.classOrGrade == "D" ? new[] { "at-rest" } : new[] { "at-rest", "in-operation" };
            }
        }

        protected override Dictionary<string, Dictionary<string, double>> AlarmLimits { get; }
        protected override int SampleTimeFloor => 60;

        /// <summary>
        /// Volume in litres that would hold 20 particles at the limit. For grade A with the 5.0
        /// channel, 20 / 20 × 1000 gives 1000 L. With 0.5 at 3520 it gives about 5.68 L. With D at
        /// 0.5, 3520000 gives about 0.0057 L, which is raised to 2 L.
        /// </summary>
        protected override double CalculateMinSampleVolume()
        {
            var ConcLimit = CalculateConcentrationLimit();
            // Minimum of 20 particles
            // Minimum volume of 2L
            return Math.Max((20 / ConcLimit) * 1000, 2);
        }

        public override bool ChannelLimitsLocked => true;


        /// <summary>
        /// For example, "A" gives "A", "B" with "in-operation" gives "B-IO", and "C" with any other
        /// status gives "C-AR".
        /// </summary>
        protected override string GetGradeLookup()
        {
            var grade = recipe.roomParam.classOrGrade;
            if (grade == "A" || grade == "D")
            {
                return grade;
            }
            return grade + (recipe.roomParam.roomStatus == "in-operation" ? "-IO" : "-AR");
        }
    }
}
