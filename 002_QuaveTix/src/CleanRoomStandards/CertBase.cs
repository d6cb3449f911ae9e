/*
 * Derives certification limits and sample settings from a table of alarm limits that a subclass
 * supplies, keyed first by a grade lookup string and then by channel size label. The concentration
 * limit is the limit of the highest-index enabled channel that has an entry. The minimum sample
 * time comes from the subclass's minimum sample volume, converted to seconds through the
 * calibration flow rate and raised to SampleTimeFloor. ResetRecipe normalizes the room settings,
 * calls the base reset (which enables every channel), then disables channels with no limit.
 * ValidateChannelAlarmSettings warns when a channel that has a limit is left disabled.
 */
using ApexZDriver.v101.Concretes;
using System;
using System.Collections.Generic;
using System.Linq;

namespace QuaveTix.CleanRoomStandards
{
    public abstract class CertBase : Custom
    {
        protected CertBase(Recipe recipe, Calibration calibration) : base(recipe, calibration)
        {
        }

        /// <summary>
        /// The outer key must equal what GetGradeLookup returns, and the inner key must equal a
        /// label in calibration.ChannelParam.ChannelLabels. A missing key at either level means the
        /// channel has no limit.
        /// </summary>
        protected abstract Dictionary<string, Dictionary<string, double>> AlarmLimits { get; }

        protected abstract double CalculateMinSampleVolume();

        protected abstract string GetGradeLookup();

        public override string CertTargetLimit => "m³";

        /// <summary>
        /// Certification recipes reset to MinCycles, one unless a subclass changes it.
        /// </summary>
        public override int DefaultCycles => MinCycles;

        public override string[] GetAllowedFlowUnits => new string[] { "L" };

        public override string GetClassLabel => "Class";

        public override IEnumerable<string> GetRoomAreaUnitsOptions => new[] { "ft²", "m²" };

        public override double MaxRoomArea => 0;

        public override int MinCycles => 1;

        public override double MinRoomArea => 1;

        public override int MinSampleTime
        {
            get
            {
                // The volume comes from CalculateConcentrationLimit through the subclass, so
                // changing the grade, the room status or the enabled channels changes the minimum
                // time.
                var minSampleVolume = CalculateMinSampleVolume();
                var minSampTime = Units.GetSampleTimeFromVolume(minSampleVolume, calibration.FlowParam.FlowRate, recipe.sampleParam.sampleVolumeUnits, calibration.FlowParam.FlowRateUnits);
                // For example, if the volume and flow rate give 30 s and SampleTimeFloor is 60,
                // the result is 60.
                return Math.Max(minSampTime, SampleTimeFloor);
            }
        }

        public override IEnumerable<string> RoomStatusOptions => new[] { "as-built", "at-rest", "in-operation" };

        /// <summary>
        /// Optional amount for minimum sample time regardless of volume collected, in sec
        /// </summary>
        protected virtual int SampleTimeFloor => 0;

        /// <summary>
        /// Scans channels from the highest index down and returns the limit of the first enabled
        /// channel whose label is in the table. It returns NaN when the grade key is absent or no
        /// enabled channel has a limit. For example, with EuGmp grade "A", "0.5" at index 2 and
        /// "5.0" at index 4, both enabled, the result is 20; with only index 2 enabled it is 3520.
        /// </summary>
        public override double CalculateConcentrationLimit()
        {
            var gradelookup = GetGradeLookup();
            if (AlarmLimits.TryGetValue(gradelookup, out var limits))
            {
                // Starts with the largest size channel.
                // The current approach is to choose the largest size in the conc alarm limits that's also enabled in the channelParam
                for (int i = recipe.particleParam.channelMax - 1; i >= 0; i--)
                {
                    if (recipe.particleParam.channelEnable[i])
                    {
                        var alarmLimit = GetAlarmLimit(calibration.ChannelParam.ChannelLabels[i]);
                        if (alarmLimit != null)
                        {
                            return alarmLimit.Value;
                        }
                    }
                }
            }
            return Double.NaN;
        }

        /// <summary>
        /// Returns null when either the grade key or the channel label is absent. Any exception
        /// during the lookup also comes back as null; for example, a null grade string makes
        /// Dictionary.TryGetValue throw.
        /// </summary>
        public override double? GetAlarmLimit(string channelSize)
        {
            try
            {
                if (AlarmLimits.TryGetValue(GetGradeLookup(), out var limits))
                {
                    return limits.TryGetValue(channelSize, out var limit) ? (double?) limit : null;
                }

                return null;
            }
            catch
            {
                return null;
            }
        }

        /// <summary>
        /// The class or grade is corrected before the room status because a subclass's
        /// RoomStatusOptions can depend on the grade, as in EuGmp. Each field that is not in its
        /// option list falls back to the first option.
        /// </summary>
        public override void ResetRecipe()
        {
            if (!GetClassOptions.Contains(recipe.roomParam.classOrGrade))
            {
                recipe.roomParam.classOrGrade = GetClassOptions.First();
            }
            if (!RoomStatusOptions.Contains(recipe.roomParam.roomStatus))
            {
                recipe.roomParam.roomStatus = RoomStatusOptions.First();
            }
            if (GetAirflowStatusOptions != null && !GetAirflowStatusOptions.Contains(recipe.roomParam.airflow))
            {
                recipe.roomParam.airflow = GetAirflowStatusOptions.First();
            }
            if (GetRoomAreaUnitsOptions != null && !GetRoomAreaUnitsOptions.Contains(recipe.roomParam.areaUnits))
            {
                recipe.roomParam.areaUnits = GetRoomAreaUnitsOptions.First();
            }
            // The area is clamped into the range: a value above MaxRoomArea is lowered to it,
            // otherwise a value below MinRoomArea is raised to it.
            var roomMax = MaxRoomArea;
            if (recipe.roomParam.area > roomMax)
            {
                recipe.roomParam.area = roomMax;
            }
            else
            {
                var roomMin = MinRoomArea;
                if (recipe.roomParam.area < roomMin)
                {
                    recipe.roomParam.area = roomMin;
                }
            }

            // The base reset enables every channel and resets the sample settings. The loop below
            // must come after it, because it turns back off the channels that have no alarm limit
            // for the current grade.
            base.ResetRecipe();

            // Now disable channels that don't have extant alarm limits
            for (int i = recipe.particleParam.channelMax - 1; i >= 0; i--)
            {
                GetAlarmLimit(calibration.ChannelParam.ChannelLabels[i]);
                if (GetAlarmLimit(calibration.ChannelParam.ChannelLabels[i]) == null)
                {
                    recipe.particleParam.channelEnable[i] = false;
                }
            }
        }
        /// <summary>
        /// Sets or removes the NotAllChannelsEnable warning on every call, so the warnings
        /// dictionary reflects only the latest check.
        /// </summary>
        public override void ValidateChannelAlarmSettings()
        {
            bool missingChannel = false;
            for (int i = recipe.particleParam.channelMax - 1; i >= 0; i--)
            {
                if (!recipe.particleParam.channelEnable[i])
                {
                    if (GetAlarmLimit(calibration.ChannelParam.ChannelLabels[i]) != null)
                    {
                        // This channel has a known limit, but is not enabled
                        missingChannel = true;
                    }
                }
            }

            if (missingChannel)
            {
                validationWarnings[ValidationRules.NotAllChannelsEnable] = "Some allowed channels are not enabled.";
            }
            else
            {
                validationWarnings.Remove(ValidationRules.NotAllChannelsEnable);
            }
        }
    }
}
