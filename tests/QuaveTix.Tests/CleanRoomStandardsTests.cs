/*
 * Checks the cleanroom standard rule classes Custom, Iso146441, Iso146441_2015, Fed209E and EuGmp,
 * along with the Units helpers, against worked figures. Each test builds a recipe with NewRecipe,
 * holding a class or grade, a room area and units, at-rest status and non-unidirectional airflow.
 * It also builds a calibration with NewCalibration, holding a flow rate and the six labels in
 * Channels. The rule object reads both and derives minimum locations, cycles, sample time, alarm
 * limits and options. ResetRecipe writes defaults back into the recipe it was given, and Validate
 * fills ValidationErrors and ValidationWarnings keyed by ValidationRules, so tests change the
 * recipe and validate again to see the effect.
 */
using System.Collections.Generic;
using System.Linq;
using ApexZDriver.Instrument.Components;
using ApexZDriver.v101.Concretes;
using ApexZDriver.v200.Concretes;
using QuaveTix.CleanRoomStandards;
using Xunit;
using Calibration = ApexZDriver.v101.Concretes.Calibration;
using Recipe = ApexZDriver.v101.Concretes.Recipe;

namespace QuaveTix.Tests
{
    public class CleanRoomStandardsTests
    {
        /// <summary>
        /// Enable arrays line up with this order, so index 2 is "1.0" and index 5 is "10.0".
        /// </summary>
        private static readonly string[] Channels = { "0.3", "0.5", "1.0", "3.0", "5.0", "10.0" };

        private static Recipe NewRecipe(string classOrGrade, double area = 10, string areaUnits = Units.MetersSquared, string volumeUnits = Units.Liters)
        {
            var recipe = Recipe.CreateNewEmptyRecipe("R", 1);
            recipe.roomParam = new RoomParam { classOrGrade = classOrGrade, area = area, areaUnits = areaUnits, roomStatus = RoomStatus.AtRest, airflow = AirFlowTypes.NonUnidirectional };
            recipe.sampleParam.sampleVolumeUnits = volumeUnits;
            return recipe;
        }

        /// <summary>
        /// The default rate is 2.83 litres per minute, and the sample-time figures below are
        /// computed from it.
        /// </summary>
        private static Calibration NewCalibration(double flowRate = 2.83, string flowUnits = Units.LitersPerMinute) => new Calibration
        {
            FlowParam = new CalibrationFlowParam { FlowRate = flowRate, FlowRateUnits = flowUnits },
            ChannelParam = new CalibrationChannelParam { ChannelLabels = Channels.ToList() },
        };

        [Fact]
        public void Units_ConvertBetweenTimeAndVolume()
        {
            // 60 s at 1 CFM is 1 ft³; 28.316 l/min for a minute is also 1 ft³, and 1000 l/min for
            // a minute is 1 m³. An area unit given as the volume unit yields NaN.
            Assert.Equal(1, Units.CalculateSampleVolumeFromSampleTime(60, 1, Units.FeetCubed, Units.CubicFeetMinute), 6);
            Assert.Equal(1, Units.CalculateSampleVolumeFromSampleTime(60, 28.316, Units.FeetCubed, Units.LitersPerMinute), 6);
            Assert.Equal(1, Units.CalculateSampleVolumeFromSampleTime(60, 1000, Units.MetersCubed, Units.LitersPerMinute), 6);
            Assert.True(double.IsNaN(Units.CalculateSampleVolumeFromSampleTime(60, 1, Units.MetersSquared, Units.LitersPerMinute)));
            // 1 m³ at 1 CFM takes 2118.9 s, rounded up; 1 l at 1 l/min exactly 60 s.
            Assert.Equal(2119, Units.GetSampleTimeFromVolume(1, 1, Units.MetersCubed, Units.CubicFeetMinute));
            Assert.Equal(60, Units.GetSampleTimeFromVolume(1, 1, Units.Liters, Units.LitersPerMinute));
            // An unrecognised flow unit, here "CFH", yields 0 rather than NaN.
            Assert.Equal(0, Units.GetSampleTimeFromVolume(1, 1, Units.Liters, "CFH"));
        }

        [Fact]
        public void Custom_ResetsAndValidatesSampleSettings()
        {
            // The "gal" units and the disabled channel 2 are set only so that ResetRecipe can be
            // seen to overwrite them.
            var recipe = NewRecipe(null, volumeUnits: "gal");
            recipe.particleParam.channelEnable[2] = false;
            var custom = new Custom(recipe, NewCalibration());

            custom.ResetRecipe();
            Assert.All(recipe.particleParam.channelEnable, Assert.True);
            Assert.Equal("CUSTOM", recipe.roomParam.roomType);
            Assert.Equal((Units.FeetCubed, 1, 6), (recipe.sampleParam.sampleVolumeUnits, recipe.sampleParam.sampleCycles, recipe.sampleParam.sampleTime));

            // 86400 is above the allowed maximum, 5 is below the minimum and 60 passes, and the
            // error text names the bound that was crossed. With no locations the LocationCount
            // error also appears, and adding one location clears every error.
            recipe.sampleParam.sampleTime = 86400;
            custom.Validate();
            Assert.Contains("above maximum", custom.ValidationErrors[ValidationRules.SampleTimeOutOfRange]);
            Assert.True(custom.ValidationErrors.ContainsKey(ValidationRules.LocationCount));

            recipe.sampleParam.sampleTime = 5;
            custom.Validate();
            Assert.Contains("below minimum", custom.ValidationErrors[ValidationRules.SampleTimeOutOfRange]);

            recipe.sampleParam.sampleTime = 60;
            recipe.locations.Add(1);
            custom.Validate();
            Assert.Empty(custom.ValidationErrors);
        }

        [Fact]
        public void Iso146441_LocationsCyclesAndSampleTime()
        {
            var calibration = NewCalibration();
            // The three counts match rounding up the square root of the area in m²: √50 ≈ 7.07
            // gives 8, √49 = 7 gives 7, and 100 ft² ≈ 9.29 m² with √9.29 ≈ 3.05 gives 4.
            Assert.Equal(8, new Iso146441(NewRecipe("5", 50), calibration).MinSampleLocations);
            Assert.Equal(7, new Iso146441(NewRecipe("5", 49), calibration).MinSampleLocations);
            Assert.Equal(4, new Iso146441(NewRecipe("5", 100, Units.FeetSquared), calibration).MinSampleLocations);
            // A 1 m² room gets 3 cycles, while a 50 m² room needs only one.
            Assert.Equal(3, new Iso146441(NewRecipe("5", 1), calibration).MinCycles);
            Assert.Equal(1, new Iso146441(NewRecipe("5", 50), calibration).MinCycles);

            // Class 5: the largest enabled channel with a limit is 5.0 µm (29/m³): 689.66 l at 2.83 l/min.
            Assert.Equal(14622, new Iso146441(NewRecipe("5"), calibration).MinSampleTime);
            // The 10.0 channel has no class 5 limit, so its alarm limit is null.
            Assert.Null(new Iso146441(NewRecipe("5"), calibration).GetAlarmLimit("10.0"));

            // Reset: unknown class to the first option, area clamped, channels without a limit off.
            var recipe = NewRecipe("5", 2000000);
            var iso = new Iso146441(recipe, calibration);
            iso.ResetRecipe();
            Assert.Equal(998001, recipe.roomParam.area);
            Assert.Equal(new[] { true, true, true, false, true, false }, recipe.particleParam.channelEnable);
            // With only limit-less channels off there is no NotAllChannelsEnable warning, but
            // turning off the 0.3 channel raises it.
            iso.Validate();
            Assert.False(iso.ValidationWarnings.ContainsKey(ValidationRules.NotAllChannelsEnable));
            recipe.particleParam.channelEnable[0] = false;
            iso.Validate();
            Assert.True(iso.ValidationWarnings.ContainsKey(ValidationRules.NotAllChannelsEnable));

            // Class 12 is not among the options, so reset falls back to the first option, "2".
            recipe.roomParam.classOrGrade = "12";
            iso.ResetRecipe();
            Assert.Equal("2", recipe.roomParam.classOrGrade);
        }

        [Fact]
        public void Iso146441_2015_TableAndReducedLimits()
        {
            var calibration = NewCalibration();
            // 30 m² gives 8 locations, 1000 m² gives 27 and 1500 m² gives 41.
            Assert.Equal(8, new Iso146441_2015(NewRecipe("5", 30), calibration).MinSampleLocations);
            // Above 36 m² the table asks for 10 locations.
            Assert.Equal(10, new Iso146441_2015(NewRecipe("5", 36.5), calibration).MinSampleLocations);
            Assert.Equal(27, new Iso146441_2015(NewRecipe("5", 1000), calibration).MinSampleLocations);
            Assert.Equal(41, new Iso146441_2015(NewRecipe("5", 1500), calibration).MinSampleLocations);
            // Unlike Iso146441, which gives 3 cycles for a 1 m² room, this gives one.
            Assert.Equal(1, new Iso146441_2015(NewRecipe("5", 1), calibration).MinCycles);

            // 2015 drops 5.0 µm from class 5, so 1.0 µm (832/m³) decides: 24.04 l.
            Assert.Equal(510, new Iso146441_2015(NewRecipe("5"), calibration).MinSampleTime);
            // The removal changes the 2015 rules only.
            Assert.Equal(29, new Iso146441(NewRecipe("5"), calibration).GetAlarmLimit("5.0"));
            // Class 9 offers only the in-operation room status.
            Assert.Equal(new[] { "in-operation" }, new Iso146441_2015(NewRecipe("9"), calibration).RoomStatusOptions);

            var noSmallChannels = NewCalibration();
            noSmallChannels.ChannelParam.ChannelLabels = new List<string> { "0.5", "1.0", "5.0" };
            // Without a 0.3 channel in the calibration, the first class offered is "3".
            Assert.Equal("3", new Iso146441_2015(NewRecipe("5"), noSmallChannels).GetClassOptions.First());
        }

        [Fact]
        public void Fed209E_LocationsAreaAndSampleTime()
        {
            var calibration = NewCalibration(1, Units.CubicFeetMinute);
            var recipe = NewRecipe("100", 1000, Units.FeetSquared, Units.FeetCubed);
            recipe.roomParam.airflow = AirFlowTypes.UniDirectional;
            var fed = new Fed209E(recipe, calibration);
            // A 1000 ft² class 100 room with unidirectional airflow needs 40 locations and one
            // cycle.
            Assert.Equal(40, fed.MinSampleLocations);
            Assert.Equal(1, fed.MinCycles);
            Assert.Equal(24975, fed.MaxRoomArea);
            // Class 100: 3.0 µm (1.94/ft³) is the largest channel with a limit: 10.31 ft³ at 1 CFM.
            Assert.Equal(619, fed.MinSampleTime);

            // Class 100000 in 100 ft² needs 2 locations and 3 cycles.
            var small = new Fed209E(NewRecipe("100000", 100, Units.FeetSquared, Units.FeetCubed), calibration);
            Assert.Equal(2, small.MinSampleLocations);
            Assert.Equal(3, small.MinCycles);
            Assert.Equal(928.1, new Fed209E(NewRecipe("100", 10), calibration).MaxRoomArea, 3);
        }

        [Fact]
        public void EuGmp_GradeLimitsAndSampleTimeFloor()
        {
            var calibration = NewCalibration(28.3);
            var recipe = NewRecipe("B");
            recipe.roomParam.roomStatus = RoomStatus.InOperation;
            // Grade B's 0.5 limit is 352000 in operation. At rest the 5.0 limit is 29 and 1.0 has
            // none, and grade D offers only at-rest.
            Assert.Equal(352000, new EuGmp(recipe, calibration).GetAlarmLimit("0.5"));
            recipe.roomParam.roomStatus = RoomStatus.AtRest;
            Assert.Equal(29, new EuGmp(recipe, calibration).GetAlarmLimit("5.0"));
            Assert.Null(new EuGmp(recipe, calibration).GetAlarmLimit("1.0"));
            Assert.Equal(new[] { "at-rest" }, new EuGmp(NewRecipe("D"), calibration).RoomStatusOptions);

            // Grade A: 20 particles of 5.0 µm need 1000 l (2121 s); grade D needs only 2 l, so the 60 s floor applies.
            Assert.Equal(2121, new EuGmp(NewRecipe("A"), calibration).MinSampleTime);
            Assert.Equal(60, new EuGmp(NewRecipe("D"), calibration).MinSampleTime);
        }
    }
}
