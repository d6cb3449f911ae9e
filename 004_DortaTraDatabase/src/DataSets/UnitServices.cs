/*
 * Maps instrument data types to the unit sets they may be shown in, picks a default unit for each
 * data type, translates unit IDs to and from short display strings, and converts values between
 * units. A static constructor builds the shared unit collections and a Hashtable keyed by data
 * type once, before any member runs. DataTypeUnits reads that table and falls back to fixed
 * collections. GetDefault picks a unit ID, partly from stored properties, then passes it through
 * TypeIDToTypeString to build a Units object. Convert and CanInvert treat µS/cm and MOhms-cm as
 * reciprocals; other unit pairs use the UnitsScale and UnitsOffset tables.
 */
using System;
using System.Collections;
using DortaTra.DataStructures.DataSets;
using DortaTra.Database.Properties;

namespace DortaTra.Database.DataSets
{
    //*************************************************************
    //**** class UnitServices
    //*************************************************************
    public class UnitServices
    {
        /// <summary>
        /// Maps a data type to the UnitCollection it may use. Several keys share one collection
        /// instance, so DataTypeUnits returns the same object for, say, Pressure and Vacuum.
        /// Lookups depend on how DataType implements Equals and GetHashCode.
        /// </summary>
        private static Hashtable m_hashUnitCols;
        /// <summary>
        /// Last-resort result of DataTypeUnits, holding only UnitTypes.None, so callers get a
        /// collection rather than null.
        /// </summary>
        private static UnitCollection m_colUnitsNone;
        /// <summary>
        /// Used for any data type that reports IsNormalizedParticleCount. Such types are matched by
        /// that predicate rather than stored in the table.
        /// </summary>
        private static UnitCollection m_colUnitsNormalizedCounts;
        /// <summary>
        /// Used for data types that report IsIAQMassConcentration. Like normalized counts, these
        /// are picked by predicate in DataTypeUnits rather than by a table key.
        /// </summary>
        private static UnitCollection m_colUnitsIAQMassConcentration;

        //****************************************************
        //**** Default private constructor
        //****************************************************
        private UnitServices()
        {
        }

        //****************************************************
        //**** Static constructor
        //****************************************************
        static UnitServices()
        {
            // These two locals are declared before the block because each one is stored under
            // three different table keys below.
            UnitCollection colUnitsDiffPressure;
            UnitCollection colUnitsESD;

            //*** Init Unit Collections

            m_colUnitsNone = new UnitCollection(UnitTypes.None);

            // The four normalized-count units cover both the airborne default (per cubic foot) and
            // the liquid default (per millilitre) chosen in GetDefault.
            m_colUnitsNormalizedCounts = new UnitCollection(
                UnitTypes.ParticlesPerCubicFoot,
                UnitTypes.ParticlesPerCubicMeter,
                UnitTypes.ParticlesPerLiter,
                UnitTypes.ParticlesPerMilliliter);

            // These two mass-concentration units cover the per-cubic-metre default used by
            // GetDefault.
            m_colUnitsIAQMassConcentration = new UnitCollection(
                UnitTypes.MicrogramsPerCubicMeter,
                UnitTypes.MicrogramsPerCubicFeet);

            //*** Init Unit Hashtable
            
            m_hashUnitCols = new Hashtable();

            // The table was just created, so this block runs on every type initialization; all
            // table entries are added inside it.
            if (m_hashUnitCols != null)
            {
                // Each collection lists the units a data type may be shown in. The GetDefault
                // fallback for that type appears in its collection, for example Seconds here.
                UnitCollection colUnitsSampleTime = new UnitCollection(UnitTypes.Seconds,
                    UnitTypes.Minutes,
                    UnitTypes.Hours);

                // The SampleVolume default in GetDefault, FeetCubed, is first in this set.
                UnitCollection colUnitsSampleVolume = new UnitCollection(UnitTypes.FeetCubed,
                    UnitTypes.MetersCubed,
                    UnitTypes.Liters,
                    UnitTypes.Milliliters);

                // The Temperature default, Fahrenheit, comes from the "units_temperature" property
                // when that property is set.
                UnitCollection colUnitsTemp = new UnitCollection(UnitTypes.Fahrenheit,
                    UnitTypes.Celsius,
                    UnitTypes.Kelvin);

                // The only option is Percent, so GetDefault returns Percent without consulting a
                // property. This set is also reused for CalibrationReference.
                UnitCollection colUnitsRelHum = new UnitCollection(UnitTypes.Percent);

                // Air velocity offers the two units that TypeStringToTypeID maps from "ft/m" and
                // "m/s".
                UnitCollection colUnitsAirVelocity = new UnitCollection(
                    UnitTypes.FeetPerMinute,
                    UnitTypes.MetersPerSecond);

                // differential pressure in Liquid-H adds mmH2O, mmHg, cmHg options
                colUnitsDiffPressure = new UnitCollection(
                    UnitTypes.InchesH2O,
                    UnitTypes.InchesHg,
                    UnitTypes.mmH2O,
                    UnitTypes.mmHg,
                    UnitTypes.cmHg,
                    UnitTypes.Pascals,
                    UnitTypes.Kilopascals,
                    UnitTypes.Bar,
                    UnitTypes.Millibar);

                // Volts and millivolts are shared by ESD, Voltage and LaserVoltage, and GetDefault
                // gives Volts for all three.
                colUnitsESD = new UnitCollection(UnitTypes.Volts,
                                 UnitTypes.Millivolts);

                // The FlowRate default is fixed at CubicFeetPerMinute in GetDefault, with no
                // property lookup.
                UnitCollection colUnitsFlowRate = new UnitCollection(UnitTypes.CubicFeetPerMinute,
                    UnitTypes.CubicMetersPerMinute,
                    UnitTypes.LitersPerMinute,
                    UnitTypes.MillilitersPerMinute);

                // add MOhms-cm for Liquid-H conductivity sensor
                UnitCollection colUnitsConductivity = new UnitCollection(
                    UnitTypes.MicroSiemensPerCentimeter,
                    UnitTypes.MegaOhmsCentimeter);

                // Hashtable.Add throws on a duplicate key, and an exception in a static
                // constructor makes the whole class unusable. Each data type must therefore appear
                // only once below.
                m_hashUnitCols.Add(DataTypes.SampleTime, colUnitsSampleTime);
                m_hashUnitCols.Add(DataTypes.SampleVolume, colUnitsSampleVolume);
                m_hashUnitCols.Add(DataTypes.Temperature, colUnitsTemp);
                m_hashUnitCols.Add(DataTypes.RelativeHumidity, colUnitsRelHum);
                // CalibrationReference reuses the relative-humidity set, so both offer only
                // Percent.
                m_hashUnitCols.Add(DataTypes.CalibrationReference, colUnitsRelHum);
                m_hashUnitCols.Add(DataTypes.AirVelocity, colUnitsAirVelocity);
                m_hashUnitCols.Add(DataTypes.DiffPressure, colUnitsDiffPressure);
                // Pressure and Vacuum share the differential-pressure instance, and GetDefault
                // reads the same "units_diff_pressure" property for all three.
                m_hashUnitCols.Add(DataTypes.Pressure, colUnitsDiffPressure);
                m_hashUnitCols.Add(DataTypes.Vacuum, colUnitsDiffPressure);
                m_hashUnitCols.Add(DataTypes.ESD, colUnitsESD);
                // Voltage and LaserVoltage share the ESD instance, matching the shared Volts
                // default in GetDefault.
                m_hashUnitCols.Add(DataTypes.Voltage, colUnitsESD);
                m_hashUnitCols.Add(DataTypes.LaserVoltage, colUnitsESD);
                m_hashUnitCols.Add(DataTypes.FlowRate, colUnitsFlowRate);
                // Conductivity offers both µS/cm and MOhms-cm; Convert handles the move between
                // them as a reciprocal.
                m_hashUnitCols.Add(DataTypes.Conductivity, colUnitsConductivity);
            }
        }

        //****************************************************
        //**** Convert() method
        //****************************************************
        public static double Convert(double dValue, Units unitsFrom, Units unitsTo)
        {
            // The result is dValue * dScale + dOffset, so an affine conversion works. For example,
            // with a scale of 2 and an offset of 5, a value of 10 becomes 25.
            double dScale, dOffset;

            // if the units are converted between µS/cm and MOhm-cm, do not implement any normal multiply
            if ((dValue != 0d) && (((unitsFrom.TypeString.Equals("µS/cm")) &&
                             (unitsTo.TypeString.Equals("MOhms-cm"))) ||
                            ((unitsFrom.TypeString.Equals("MOhms-cm")) &&
                             (unitsTo.TypeString.Equals("µS/cm")))))
            {
                // Conductivity and resistivity are reciprocals, so 2 µS/cm becomes 0.5 MOhms-cm
                // and 4 MOhms-cm becomes 0.25 µS/cm. A zero value skips this branch and goes to
                // the scale and offset lookup. The match is exact and case-sensitive on the
                // strings that TypeIDToTypeString produces, including the µ character.
                return 1 / dValue;
            }

            // The scale and offset are fetched separately for the same pair. A pair may rely
            // mainly on one of them, as CanConvert accepts a pair found in either table.
            dScale = UnitsScale.Get(unitsFrom, unitsTo);

            dOffset = UnitsOffset.Get(unitsFrom, unitsTo);

            // When neither branch applies, both factors come from the unit-pair tables, and the
            // returned value is in unitsTo.
            return (dValue * dScale) + dOffset;
        }

        //****************************************************
        //**** CanConvert() method
        //****************************************************
        public static bool CanConvert(Units unitsFrom, Units unitsTo)
        {
            // True when either table lists the pair. This does not cover the µS/cm and MOhms-cm
            // reciprocal, which CanInvert reports instead.
            return UnitsScale.Contains(unitsFrom, unitsTo) ||
                   UnitsOffset.Contains(unitsFrom, unitsTo);
        }

        //****************************************************
        //**** CanInvert() method
        //****************************************************
        public static bool CanInvert(Units unitsFrom, Units unitsTo)
        {
            // Matches the same two strings, in either direction, as the reciprocal branch in
            // Convert. It does not look at the value, although Convert skips the reciprocal when
            // the value is zero.
            if (((unitsFrom.TypeString.Equals("µS/cm")) &&
                             (unitsTo.TypeString.Equals("MOhms-cm"))) ||
                            ((unitsFrom.TypeString.Equals("MOhms-cm")) &&
                             (unitsTo.TypeString.Equals("µS/cm"))))
            {
                // The string comparisons are ordinal and case-sensitive, so "µs/cm" or "MOhms-CM"
                // would reach the false branch.
                return true;
            }
            return false;
        }

        //****************************************************
        //**** GetDefault() method
        //****************************************************
        public static Units GetDefault(DataType typeData)
        {
            // Stays None when no branch matches, and TypeIDToTypeString then yields an empty
            // string for the returned Units. A normalized count that is neither airborne nor
            // liquid also ends here.
            int iType = (int)UnitTypeID.None;

            // Normalized counts are tested first, so a type that is both normalized and a plain
            // particle count gets a concentration unit rather than Count. Airborne types read
            // "units_concentration" with ParticlesPerCubicFoot as the default argument; liquid
            // types read their own key with ParticlesPerMilliliter.
            if (typeData.IsNormalizedParticleCount())
            {
                if (typeData.IsAirborneParticle())
                    iType = PropertyManager.Get("units_concentration",
                                                (int)UnitTypeID.ParticlesPerCubicFoot);

                else if (typeData.IsLiquidParticle())
                    iType = PropertyManager.Get("units_liquid_normalized_counts",
                                                (int)UnitTypeID.ParticlesPerMilliliter);
            }
            else if (typeData.IsIAQMassConcentration())
            {
                // Each PropertyManager.Get call passes a stored-property key and the built-in unit
                // as an int. The result is cast back to UnitTypeID, and an int that matches no
                // case below turns into an empty type string.
                iType = PropertyManager.Get("units_iaq_mass_concentration",
                                            (int)UnitTypeID.MicrogramsPerCubicMeter);
            }
            else if (typeData.IsParticleCount() || typeData.IsDifferentialParticleCount() || typeData.IsSummationParticleCount())
                iType = (int)UnitTypeID.Count;
            else if (typeData.Equals(DataTypes.SampleTime))
                iType = PropertyManager.Get("units_sample_time",
                                            (int)UnitTypeID.Seconds);
            else if (typeData.Equals(DataTypes.SampleVolume))
                iType = PropertyManager.Get("units_sample_volume",
                                            (int)UnitTypeID.FeetCubed);
            else if (typeData.Equals(DataTypes.Temperature))
                iType = PropertyManager.Get("units_temperature",
                                            (int)UnitTypeID.Fahrenheit);
            else if (typeData.Equals(DataTypes.RelativeHumidity))
                iType = (int)UnitTypeID.Percent;
            else if (typeData.Equals(DataTypes.CalibrationReference))
                iType = (int)UnitTypeID.Percent;
            else if (typeData.Equals(DataTypes.AirVelocity))
                iType = PropertyManager.Get("units_air_velocity",
                                            (int)UnitTypeID.FeetPerMinute);
            else if (typeData.Equals(DataTypes.DiffPressure))
                    iType = PropertyManager.Get("units_diff_pressure",
                                                (int)UnitTypeID.InchesH2O);
            else if (typeData.Equals(DataTypes.Pressure))
                    iType = PropertyManager.Get("units_diff_pressure",
                                                (int)UnitTypeID.InchesH2O);
            else if (typeData.Equals(DataTypes.Vacuum))
                    iType = PropertyManager.Get("units_diff_pressure",
                                                (int)UnitTypeID.InchesH2O);
            else if (typeData.Equals(DataTypes.ESD))
                iType = (int)UnitTypeID.Volts;
            else if (typeData.Equals(DataTypes.Voltage))
                iType = (int)UnitTypeID.Volts;
            else if (typeData.Equals(DataTypes.LaserVoltage))
                iType = (int)UnitTypeID.Volts;
            else if (typeData.Equals(DataTypes.FlowRate))
                iType = (int)UnitTypeID.CubicFeetPerMinute;
            else if (typeData.Equals(DataTypes.Conductivity))
                iType = PropertyManager.Get("units_conductivity_sensor",
                                            (int)UnitTypeID.MicroSiemensPerCentimeter);

            // Units are built from the display string rather than the ID. For example, Temperature
            // with no stored override gives Fahrenheit, then "F", then new Units("F").
            return new Units(TypeIDToTypeString((UnitTypeID)iType));
        }

        //****************************************************
        //**** TypeStringToTypeID() method
        //****************************************************
        public static UnitTypeID TypeStringToTypeID(string sUnitsType)
        {
            // Reverse of TypeIDToTypeString. Every string produced there maps back to the same ID
            // here, so a value round-trips through the pair.
            UnitTypeID iType;

            // A C# string switch matches exactly and is case-sensitive; "ML" or " ml" falls to
            // default. A null input also reaches default.
            switch(sUnitsType)
            {
                case "#":
                    iType = UnitTypeID.Count;
                    break;
                case "%":
                    iType = UnitTypeID.Percent;
                    break;
                case "s":
                    iType = UnitTypeID.Seconds;
                    break;
                case "min":
                    iType = UnitTypeID.Minutes;
                    break;
                case "hour":
                    iType = UnitTypeID.Hours;
                    break;
                case "F":
                    iType = UnitTypeID.Fahrenheit;
                    break;
                case "C":
                    iType = UnitTypeID.Celsius;
                    break;
                case "K":
                    iType = UnitTypeID.Kelvin;
                    break;
                case "ft":
                    iType = UnitTypeID.Feet;
                    break;
                case "m":
                    iType = UnitTypeID.Meters;
                    break;
                case "ft^2":
                    iType = UnitTypeID.FeetSquared;
                    break;
                case "m^2":
                    iType = UnitTypeID.MetersSquared;
                    break;
                case "ft^3":
                    iType = UnitTypeID.FeetCubed;
                    break;
                case "m^3":
                    iType = UnitTypeID.MetersCubed;
                    break;
                case "L":
                    iType = UnitTypeID.Liters;
                    break;
                case "ml":
                    iType = UnitTypeID.Milliliters;
                    break;
                case "CFM":
                    iType = UnitTypeID.CubicFeetPerMinute;
                    break;
                case "CMM":
                    iType = UnitTypeID.CubicMetersPerMinute;
                    break;
                case "LPM":
                    iType = UnitTypeID.LitersPerMinute;
                    break;
                case "mlpm":
                    iType = UnitTypeID.MillilitersPerMinute;
                    break;
                case "p/f3":
                    iType = UnitTypeID.ParticlesPerCubicFoot;
                    break;
                case "p/m3":
                    iType = UnitTypeID.ParticlesPerCubicMeter;
                    break;
                case "p/L":
                    iType = UnitTypeID.ParticlesPerLiter;
                    break;
                case "p/ml":
                    iType = UnitTypeID.ParticlesPerMilliliter;
                    break;
                case "ft/m":
                    iType = UnitTypeID.FeetPerMinute;
                    break;
                case "m/s":
                    iType = UnitTypeID.MetersPerSecond;
                    break;
                case "\"H2O":
                    iType = UnitTypeID.InchesH2O;
                    break;
                case "\"Hg":
                    iType = UnitTypeID.InchesHg;
                    break;
                // The display string for mmH2O is "mmWa" rather than "mmH2O", so callers must pass
                // "mmWa".
                case "mmWa":
                    iType = UnitTypeID.mmH2O;
                    break;
                case "mmHg":
                    iType = UnitTypeID.mmHg;
                    break;
                case "cmHg":
                    iType = UnitTypeID.cmHg;
                    break;
                case "Pa":
                    iType = UnitTypeID.Pascals;
                    break;
                case "kPa":
                    iType = UnitTypeID.Kilopascals;
                    break;
                case "Bar":
                    iType = UnitTypeID.Bar;
                    break;
                case "mBar":
                    iType = UnitTypeID.Millibar;
                    break;
                case "V":
                    iType = UnitTypeID.Volts;
                    break;
                case "mV":
                    iType = UnitTypeID.Millivolts;
                    break;
                case "A":
                    iType = UnitTypeID.Amps;
                    break;
                case "mA":
                    iType = UnitTypeID.Milliamps;
                    break;
                case "Ohm":
                    iType = UnitTypeID.Ohms;
                    break;
                case "mOhm":
                    iType = UnitTypeID.Milliohms;
                    break;
                case "MOhms":
                    iType = UnitTypeID.MegaOhms;
                    break;
                // This string and "MOhms-cm" are the exact literals that Convert and CanInvert
                // compare against.
                case "µS/cm":
                    iType = UnitTypeID.MicroSiemensPerCentimeter;
                    break;
                case "MOhms-cm":
                    iType = UnitTypeID.MegaOhmsCentimeter;
                    break;
                case "µg/m^3":
                    iType = UnitTypeID.MicrogramsPerCubicMeter;
                    break;
                case "µg/ft^3":
                    iType = UnitTypeID.MicrogramsPerCubicFeet;
                    break;
                // Any unrecognised string yields None rather than throwing, so callers cannot tell
                // an empty string from an unknown one.
                default:
                    iType = UnitTypeID.None;
                    break;
            }

            return iType;
        }

        //****************************************************
        //**** TypeIDToTypeString() method
        //****************************************************
        public static string TypeIDToTypeString(UnitTypeID iUnitTypeID)
        {
            // Each display string returned here is unique among the cases, which keeps
            // TypeStringToTypeID a true inverse.
            string sUnitTypeString;

            // UnitTypeID.None has no case and falls to default, as does any integer cast to
            // UnitTypeID that matches no member, such as a stored property value.
            switch (iUnitTypeID)
            {
                case UnitTypeID.Count:
                    sUnitTypeString = "#";
                    break;
                case UnitTypeID.Percent:
                    sUnitTypeString = "%";
                    break;
                case UnitTypeID.Seconds:
                    sUnitTypeString = "s";
                    break;
                case UnitTypeID.Minutes:
                    sUnitTypeString = "min";
                    break;
                case UnitTypeID.Hours:
                    sUnitTypeString = "hour";
                    break;
                case UnitTypeID.Fahrenheit:
                    sUnitTypeString = "F";
                    break;
                case UnitTypeID.Celsius:
                    sUnitTypeString = "C";
                    break;
                case UnitTypeID.Kelvin:
                    sUnitTypeString = "K";
                    break;
                case UnitTypeID.Feet:
                    sUnitTypeString = "ft";
                    break;
                case UnitTypeID.Meters:
                    sUnitTypeString = "m";
                    break;
                case UnitTypeID.FeetSquared:
                    sUnitTypeString = "ft^2";
                    break;
                case UnitTypeID.MetersSquared:
                    sUnitTypeString = "m^2";
                    break;
                case UnitTypeID.FeetCubed:
                    sUnitTypeString = "ft^3";
                    break;
                case UnitTypeID.MetersCubed:
                    sUnitTypeString = "m^3";
                    break;
                case UnitTypeID.Liters:
                    sUnitTypeString = "L";
                    break;
                case UnitTypeID.Milliliters:
                    sUnitTypeString = "ml";
                    break;
                case UnitTypeID.CubicFeetPerMinute:
                    sUnitTypeString = "CFM";
                    break;
                case UnitTypeID.CubicMetersPerMinute:
                    sUnitTypeString = "CMM";
                    break;
                case UnitTypeID.LitersPerMinute:
                    sUnitTypeString = "LPM";
                    break;
                case UnitTypeID.MillilitersPerMinute:
                    sUnitTypeString = "mlpm";
                    break;
                case UnitTypeID.ParticlesPerCubicFoot:
                    sUnitTypeString = "p/f3";
                    break;
                case UnitTypeID.ParticlesPerCubicMeter:
                    sUnitTypeString = "p/m3";
                    break;
                case UnitTypeID.ParticlesPerLiter:
                    sUnitTypeString = "p/L";
                    break;
                case UnitTypeID.ParticlesPerMilliliter:
                    sUnitTypeString = "p/ml";
                    break;
                case UnitTypeID.FeetPerMinute:
                    sUnitTypeString = "ft/m";
                    break;
                case UnitTypeID.MetersPerSecond:
                    sUnitTypeString = "m/s";
                    break;
                case UnitTypeID.InchesH2O:
                    sUnitTypeString = "\"H2O";
                    break;
                case UnitTypeID.InchesHg:
                    sUnitTypeString = "\"Hg";
                    break;
                case UnitTypeID.mmH2O:
                    sUnitTypeString = "mmWa";
                    break;
                case UnitTypeID.mmHg:
                    sUnitTypeString = "mmHg";
                    break;
                case UnitTypeID.cmHg:
                    sUnitTypeString = "cmHg";
                    break;
                case UnitTypeID.Pascals:
                    sUnitTypeString = "Pa";
                    break;
                case UnitTypeID.Kilopascals:
                    sUnitTypeString = "kPa";
                    break;
                case UnitTypeID.Bar:
                    sUnitTypeString = "Bar";
                    break;
                case UnitTypeID.Millibar:
                    sUnitTypeString = "mBar";
                    break;
                case UnitTypeID.Volts:
                    sUnitTypeString = "V";
                    break;
                case UnitTypeID.Millivolts:
                    sUnitTypeString = "mV";
                    break;
                case UnitTypeID.Amps:
                    sUnitTypeString = "A";
                    break;
                case UnitTypeID.Milliamps:
                    sUnitTypeString = "mA";
                    break;
                case UnitTypeID.Ohms:
                    sUnitTypeString = "Ohm";
                    break;
                case UnitTypeID.Milliohms:
                    sUnitTypeString = "mOhm";
                    break;
                case UnitTypeID.MicroSiemensPerCentimeter:
                    sUnitTypeString = "µS/cm";
                    break;
                case UnitTypeID.MegaOhms:
                    sUnitTypeString = "MOhms";
                    break;
                case UnitTypeID.MegaOhmsCentimeter:
                    sUnitTypeString = "MOhms-cm";
                    break;
                case UnitTypeID.MicrogramsPerCubicMeter:
                    sUnitTypeString = "µg/m^3";
                    break;
                case UnitTypeID.MicrogramsPerCubicFeet:
                    sUnitTypeString = "µg/ft^3";
                    break;
                default:
                    // The empty string is what GetDefault passes to Units when no unit was chosen,
                    // and TypeStringToTypeID maps it back to None.
                    sUnitTypeString = "";
                    break;
            }
            return sUnitTypeString;
        }

        //****************************************************
        //**** DataTypeUnits() method
        //****************************************************
        public static UnitCollection DataTypeUnits(DataType typeData)
        {
            // The lookup order is the table, then the normalized-count set, then the IAQ
            // mass-concentration set, then the None set. The first one found wins, so the result
            // is never null.
            UnitCollection colUnits = null;

            // get units associated with existing physical sample port types
            if (m_hashUnitCols != null)
            {
                // The Hashtable indexer returns null for a missing key, which lets the predicate
                // fallbacks below run. A null typeData makes the indexer throw.
                colUnits = (UnitCollection)m_hashUnitCols[typeData];
            }

            // Normalized counts have no table entry, so their collection is found by predicate.
            // For example, an airborne per-volume count returns the four particle-concentration
            // units.
            if (colUnits == null && typeData.IsNormalizedParticleCount())
            {
                colUnits = m_colUnitsNormalizedCounts;
            }

            // Checked after normalized counts. A type that matches both predicates gets the
            // normalized-count set.
            if (colUnits == null && typeData.IsIAQMassConcentration())
            {
                colUnits = m_colUnitsIAQMassConcentration;
            }
            
            // Anything not matched above, including plain particle counts, gets the single-entry
            // None collection, even though GetDefault gives plain counts the Count unit.
            if (colUnits == null)
            {
                colUnits = m_colUnitsNone;
            }

            //*** Return units

            return colUnits;
        }
    }
}
