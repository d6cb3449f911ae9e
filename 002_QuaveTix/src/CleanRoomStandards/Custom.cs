/*
 * Acts as the default clean-room standard with no grading. It holds the recipe and calibration
 * that subclasses read and change, and exposes option lists and limits as virtual members, with
 * null where no options exist. ResetRecipe enables all channels, stamps the room type and resets
 * the sample settings. Validate runs the sample-time, channel-alarm and location checks in that
 * order. Each check adds or removes its entry in validationErrors or validationWarnings, keyed by
 * ValidationRules, so after Validate the public dictionaries hold only the rules that currently
 * fail.
 */
using System;
using System.Collections.Generic;
using System.Linq;
using ApexZDriver.v101.Concretes;

namespace QuaveTix.CleanRoomStandards
{
    public class Custom : ICleanRoomStandard
    {
        protected Calibration calibration;
        protected Recipe recipe;

        /// <summary>
        /// Keyed by rule, so each rule keeps at most one message; running the check again
        /// overwrites or removes it.
        /// </summary>
        protected readonly Dictionary<ValidationRules, string> validationErrors;
        protected readonly Dictionary<ValidationRules, string> validationWarnings;

        public Custom(Recipe recipe, Calibration calibration)
        {
            this.calibration = calibration;
            this.recipe = recipe;
            validationErrors = new Dictionary<ValidationRules, string>();
            validationWarnings = new Dictionary<ValidationRules, string>();
        }

        /// <summary>
        /// Null means the standard offers no choice; CertBase.ResetRecipe checks these two lists
        /// for null before using them.
        /// </summary>
        public virtual IEnumerable<string> GetAirflowStatusOptions => null;

        public virtual string[] GetAllowedFlowUnits => new string[]
        {
            "ft³", "m³", "L"
        };

        public virtual string GetClassLabel => null;

        public virtual IEnumerable<string> GetClassOptions => null;

        public virtual IEnumerable<string> GetRoomAreaUnitsOptions => null;

        public virtual double MinRoomArea => 1;

        public virtual int MinCycles => 0;

        public virtual int DefaultCycles => 1;

        public virtual int MinSampleLocations => 1;

        public virtual IEnumerable<string> RoomStatusOptions => null;

        public Dictionary<ValidationRules, string> ValidationErrors => validationErrors;
        public Dictionary<ValidationRules, string> ValidationWarnings => validationWarnings;

        public virtual double CalculateConcentrationLimit()
        {
            return 1;
        }

        public virtual double? GetAlarmLimit(string channelSize)
        {
            return 0.0;
        }

        /// <summary>
        /// 23:59:59 parses to 86399 seconds.
        /// </summary>
        public virtual int MaxSampleTime => (int) TimeSpan.Parse("23:59:59").TotalSeconds;

        public virtual double MaxRoomArea => 0;

        /// <summary>
        /// Six seconds, used both as the reset value and as the lower bound in
        /// ValidateSampleSettings.
        /// </summary>
        public virtual int MinSampleTime => 6;

        public virtual bool ChannelLimitsLocked => false;

        public virtual string CertTargetLimit => string.Empty;
        /// <summary>
        /// Enables channels first, then sets the room type, then resets the sample. Overrides in
        /// subclasses call this partway through their own reset.
        /// </summary>
        public virtual void ResetRecipe()
        {
            SelectAllChannels();
            recipe.roomParam.roomType = RoomType;
            ResetSample();
        }

        public virtual string RoomType => "CUSTOM";

        protected virtual void SelectAllChannels()
        {
            for (int i = 0; i < recipe.particleParam.channelMax; i++)
            {
                recipe.particleParam.channelEnable[i] = true;
            }
        }

        /// <summary>
        /// The volume unit is fixed before the sample time because CertBase.MinSampleTime reads
        /// sampleVolumeUnits to turn a volume into seconds.
        /// </summary>
        public virtual void ResetSample()
        {
            if (!GetAllowedFlowUnits.Contains(recipe.sampleParam.sampleVolumeUnits))
            {
                recipe.sampleParam.sampleVolumeUnits = GetAllowedFlowUnits.First();
            }

            recipe.sampleParam.sampleCycles = DefaultCycles;
            recipe.sampleParam.sampleTime = MinSampleTime;
        }

        public void Validate()
        {
            ValidateSampleSettings();
            ValidateChannelAlarmSettings();
            ValidateLocations();
        }

        /// <summary>
        /// Time bounds are in seconds and the message formats them as TimeSpan values; for example,
        /// a maximum of 86399 appears as "(23:59:59)".
        /// </summary>
        public virtual void ValidateSampleSettings()
        {
            // Validate Sample Time
            var maxTime = MaxSampleTime;
            var minTime = MinSampleTime;
            if (recipe.sampleParam.sampleTime > maxTime)
            {
                validationErrors[ValidationRules.SampleTimeOutOfRange] = $"Sample Time is above maximum ({TimeSpan.FromSeconds(maxTime)})";
            }
            else if (recipe.sampleParam.sampleTime < minTime)
            {
                validationErrors[ValidationRules.SampleTimeOutOfRange] = $"Sample Time is below minimum ({TimeSpan.FromSeconds(minTime)})";
            }
            else
            {
                // Validation was successful; remove error
                validationErrors.Remove(ValidationRules.SampleTimeOutOfRange);
            }
            
        }

        /// <summary>
        /// Empty hook; CertBase overrides it to manage the channel warning.
        /// </summary>
        public virtual void ValidateChannelAlarmSettings()
        {
        }

        /// <summary>
        /// Not virtual; subclasses change the threshold through MinSampleLocations, which defaults
        /// to 1.
        /// </summary>
        public void ValidateLocations()
        {
            var minLocations = MinSampleLocations;
            if (recipe.locations.Count < minLocations)
            {
                validationErrors[ValidationRules.LocationCount] = $"Recipe does not include enough locations. ({minLocations})";
            }
            else
            {
                // Validation was successful; remove error
                validationErrors.Remove(ValidationRules.LocationCount);
            }
        }
    }
}
