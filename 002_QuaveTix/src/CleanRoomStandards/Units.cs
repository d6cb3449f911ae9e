/*
 * Holds the unit strings that the room rules compare against, and converts between sample time,
 * flow rate and volume. Both conversions switch first on the volume unit and then on the flow
 * unit. They treat sample time as seconds against per-minute flow rates and use 28.316 liters per
 * cubic foot. An unhandled pair of units leaves the result at its starting value.
 */
using System;

namespace QuaveTix.CleanRoomStandards
{
    public static class Units
    {
        /// <summary>
        /// Switches and comparisons match these strings exactly, so recipe fields must hold the
        /// same characters, superscripts included.
        /// </summary>
        public const string CubicFeetMinute = "CFM";
        public const string FeetCubed = "ft³";
        public const string FeetSquared = "ft²";
        public const string Liters = "L";
        public const string LitersPerMinute = "LPM";
        public const string MetersCubed = "m³";
        public const string MetersSquared = "m²";

        /// <summary>
        /// Caclutes the Sample Volume
        /// </summary>
        /// <param name="sampleTime"></param>
        /// <param name="flowRate"></param>
        /// <param name="volumeUnits"></param>
        /// <param name="flowRateUnit"></param>
        /// <returns></returns>
        public static double CalculateSampleVolumeFromSampleTime(double sampleTime, double flowRate, string volumeUnits, string flowRateUnit)
        {
            // Stays NaN for any unit pair not handled below, such as a null or m² volume unit.
            var sampleVolume = double.NaN;

            switch (volumeUnits)
            {
                case FeetCubed:
                    switch (flowRateUnit)
                    {
                        case Units.CubicFeetMinute:
                            // Converts seconds to minutes, then multiplies by the per-minute flow:
                            // 60 s at 1 CFM gives 1 ft³.
                            sampleVolume = sampleTime / 60 * flowRate;
                            break;

                        case Units.LitersPerMinute:
                            // Converts LPM to ft³ per minute, so 60 s at 28.316 LPM gives 1 ft³.
                            sampleVolume = sampleTime / 60 * (flowRate / 28.316);
                            break;
                    }
                    break;

                case MetersCubed:
                    switch (flowRateUnit)
                    {
                        case Units.CubicFeetMinute:
                            sampleVolume = sampleTime / 60 * flowRate * 0.028316;
                            break;

                        case Units.LitersPerMinute:
                            // Liters become m³ through the factor 0.001, so 60 s at 28.316 LPM
                            // gives about 0.0283 m³.
                            sampleVolume = sampleTime / 60 * flowRate * 0.001;
                            break;
                    }
                    break;

                case Units.Liters:
                    switch (flowRateUnit)
                    {
                        case Units.CubicFeetMinute:
                            sampleVolume = sampleTime / 60 * flowRate * 28.316;
                            break;

                        case Units.LitersPerMinute:
                            sampleVolume = sampleTime / 60 * flowRate;
                            break;
                    }
                    break;
            }

            return sampleVolume;
        }

        public static int GetSampleTimeFromVolume(double volume, double flowRate, string volumeUnits, string flowRateUnit)
        {
            // Any unhandled unit pair returns 0 seconds.
            var sampleTime = 0.0;

            switch (volumeUnits)
            {
                case FeetCubed:
                    switch (flowRateUnit)
                    {
                        case Units.CubicFeetMinute:
                            sampleTime = volume / flowRate * 60;
                            break;

                        case Units.LitersPerMinute:
                            // 1 foot^3 = 28.316 Liters
                            sampleTime = volume / (flowRate / 28.316) * 60;
                            break;
                    }
                    break;

                case MetersCubed:
                    switch (flowRateUnit)
                    {
                        // 1 CFM is 0.028316 m³ per minute, so 0.1 m³ at 1 CFM takes about 211.9 s.
                        case Units.CubicFeetMinute:
                            // 1 foot^3 = 28.316 Liters
                            // liters = volume / 28.316 * 1000
                            sampleTime = volume / (flowRate * 28.316 / 1000) * 60;
                            break;

                        case Units.LitersPerMinute:
                            sampleTime = volume / (flowRate / 1000) * 60;
                            break;
                    }
                    break;

                case Units.Liters:
                    switch (flowRateUnit)
                    {
                        case Units.CubicFeetMinute:
                            sampleTime = volume / (flowRate * 28.316) * 60;
                            break;

                        case Units.LitersPerMinute:
                            sampleTime = volume / flowRate * 60;
                            break;
                    }
                    break;
            }

            // Rounds up to whole seconds unless the fraction is at most 0.001, so 211.89 gives 212
            // while 60.0005 stays 60.
            return sampleTime % 1 > 0.001 ? (int)Math.Ceiling(sampleTime) : (int)Math.Floor(sampleTime);
        }
    }
}
