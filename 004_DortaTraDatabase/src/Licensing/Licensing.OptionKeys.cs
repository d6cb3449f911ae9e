/*
 * Lists the dongle memory indexes at which license values and feature options are stored, and
 * gives each index an English label for display. The indexes run from 0 to 14 with no gaps or
 * repeats, though they are declared out of numeric order. ProductType and
 * LicenseSettings.IsOptionLicensed look options up by these numbers.
 */
using System;

namespace DortaTra.Database.Licensing
{
    public class OptionKeys
    {
        /// <summary>
        /// The private constructor stops instantiation; the class only exposes constants and a
        /// static method.
        /// </summary>
        private OptionKeys() { }

        public const Int32 ProductKey1 = 0;
        public const Int32 ProductKey2 = 1;
        public const Int32 LicenseType = 2;
        public const Int32 ExpirationYear = 3;
        public const Int32 ExpirationMonth = 4;
        public const Int32 ExpirationDay = 5;
        /// <summary>
        /// Index 10 sits between OptionMaps (9) and OptionParticleStdReports (11).
        /// </summary>
        public const Int32 OptionMaxInstruments = 10;
        public const Int32 LicenseVersion = 6;
        public const Int32 OptionDataTables = 7;
        public const Int32 OptionGraphs = 8;
        public const Int32 OptionMaps = 9;
        public const Int32 OptionParticleStdReports = 11;
        public const Int32 OptionRealTimeStatus = 12;
        public const Int32 OptionAlarmTriggers = 13;
        public const Int32 OptionOPCDaServerOutput = 14;
        
        /// <summary>
        /// Matches on the constant values, so declaration order does not matter; any index outside
        /// 0..14 returns "Unknown". Example: Name(10) returns "Max Instruments".
        /// </summary>
        public static string Name(Int32 memoryIndex)
        {
            switch (memoryIndex)
            {
                case ProductKey1:
                    return "Product Key 1";

                case ProductKey2:
                    return "Product Key 2";

                case LicenseType:
                    return "License Type";

                case ExpirationYear:
                    return "Expiration Year";

                case ExpirationMonth:
                    return "Expiration Month";

                case ExpirationDay:
                    return "Expiration Day";

                case LicenseVersion:
                    return "License Version";

                case OptionDataTables:
                    return "Data Tables";

                case OptionGraphs:
                    return "Graphs";

                case OptionMaps:
                    return "Maps";

                case OptionMaxInstruments:
                    return "Max Instruments";

                case OptionParticleStdReports:
                    return "Particle Standard Reports";

                case OptionRealTimeStatus:
                    return "Real Time Status";

                case OptionAlarmTriggers:
                    return "Alarm Triggers";

                case OptionOPCDaServerOutput:
                    return "OPC DA Server Output";

                default:
                    return "Unknown";
            }
        }
    }
}
