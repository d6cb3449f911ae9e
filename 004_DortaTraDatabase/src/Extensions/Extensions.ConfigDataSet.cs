/*
 * Builds display text for a data set configuration from the instrument and location registries and
 * from the data set's own channel, data type and aggregate fields. Each lookup helper turns a null
 * registry result into an empty string. The shorter Name overloads fill in default flags or the
 * default separator, then call the six-argument Name, which joins the chosen parts with the
 * separator. The alarm log entry extension uses the one-argument overload.
 */
using System.Text; // for StringBuilder

using DortaTra.Database.Instrumentation.Devices;
using DortaTra.Database.Locations;
using DortaTra.DataStructures.DataSets;
using DortaTra.DataStructures.Instrumentation.Devices;
using DortaTra.DataStructures.Locations;

namespace DortaTra.Database.Extensions
{
    public static class ConfigDataSetExtensions
    {
        public static string InstrumentName(this ConfigDataSet cfgDataSet)
        {
            ConfigInstrument cfgInstrument = null;
            cfgInstrument = InstrumentServices.Items[cfgDataSet.DataSetKey.InstrumentID];
            if (cfgInstrument == null)
            {
                return string.Empty;
            }
            return cfgInstrument.Name;
        }

        public static string InstrumentSerialNumber(this ConfigDataSet cfgDataSet)
        {
            ConfigInstrument instrumentConfiguration = InstrumentServices.Items[cfgDataSet.DataSetKey.InstrumentID];
            if (instrumentConfiguration != null)
            {
                return instrumentConfiguration.SerialNumber;
            }
            return string.Empty;
        }

        public static string LocationName(this ConfigDataSet cfgDataSet)
        {
            ConfigLocation cfgLocation = null;
            cfgLocation = LocationServices.Items[cfgDataSet.DataSetKey.LocationID];
            if (cfgLocation == null)
            {
                return string.Empty;
            }
            return cfgLocation.NameLong;
        }

        public static string Name(this ConfigDataSet cfgDataSet)
        {
            return Name(cfgDataSet, DortaTra.Core.Strings.DataSetNameSeparator);
        }

        /// <summary>
        /// The instrument part is requested only when InstrumentServices.Items has more than one
        /// entry; for example, with one registered instrument the name starts at the location.
        /// Location, channel and data type are always requested.
        /// </summary>
        public static string Name(this ConfigDataSet cfgDataSet, string sNameSeparator)
        {
            bool bMultipleDevices = false;

            bMultipleDevices = InstrumentServices.Items.Count > 1;
            return Name(cfgDataSet, bMultipleDevices, true, true, true, sNameSeparator);
        }
        public static string Name(this ConfigDataSet cfgDataSet, bool bShowInstrument, bool bShowLocation, bool bShowChannel, bool bShowDataType)
        {
            return Name(cfgDataSet, bShowInstrument, bShowLocation, bShowChannel, bShowDataType, DortaTra.Core.Strings.DataSetNameSeparator);
        }

        /// <summary>
        /// Returns name of the dataset that is useful for display. (Aggregate code added for 7.19 Summation)
        /// </summary>
        public static string Name(this ConfigDataSet cfgDataSet, bool bShowInstrument, bool bShowLocation, bool bShowChannel, bool bShowDataType, string sNameSeparator)
        {
            StringBuilder sbComponents = new StringBuilder(string.Empty);
            string sComponent = "";
            if (sbComponents == null)
            {
                return string.Empty;
            }

            // Parts are appended in a fixed order: instrument, location, channel, data type, then
            // aggregate type. A separator is added only when the builder already holds text, so
            // none is placed before the first part.
            if (bShowInstrument)
            {
                sbComponents.Append(InstrumentName(cfgDataSet));
            }

            // Instrument, location and data type text are appended even when empty; only the
            // channel and aggregate parts are skipped when their text is empty.
            if (bShowLocation)
            {
                if (sbComponents.Length > 0)
                {
                    sbComponents.Append(sNameSeparator);
                }
                sbComponents.Append(LocationName(cfgDataSet));
            }

            if (bShowChannel)
            {
                sComponent = cfgDataSet.ChannelName;
                if (sComponent.Length > 0)
                {
                    if (sbComponents.Length > 0)
                    {
                        sbComponents.Append(sNameSeparator);
                    }
                    sbComponents.Append(sComponent);
                }
            }

            // Example: instrument "A", location "Room 1", an empty channel and a data type named
            // "X" that matches none of the particle kinds, with separator " - ", give "A - Room 1
            // - X".
            if (bShowDataType)
            {
                sComponent = cfgDataSet.DataSetKey.DataType.Name;
                // Only the first matching kind wraps the type name in its format string, so a type
                // passing several checks takes the earliest one's format; a type matching none
                // keeps its plain name.
                if (cfgDataSet.DataSetKey.DataType.IsParticleCount())
                {
                    sComponent = string.Format(DortaTra.Core.Strings.DataSetTypeNameCounts, sComponent);
                }
                else if (cfgDataSet.DataSetKey.DataType.IsNormalizedParticleCount())
                {
                    sComponent = string.Format(DortaTra.Core.Strings.DataSetTypeNameNormalized, sComponent);
                }
                else if (cfgDataSet.DataSetKey.DataType.IsDifferentialParticleCount())
                {
                    sComponent = string.Format(DortaTra.Core.Strings.DataSetTypeNameDifferentialCounts, sComponent);
                }
                else if (cfgDataSet.DataSetKey.DataType.IsIAQMassConcentration())
                {
                    sComponent = string.Format(DortaTra.Core.Strings.DataSetTypeNameIAQ, sComponent);
                }
                else if (cfgDataSet.DataSetKey.DataType.IsSummationParticleCount())
                {
                    sComponent = string.Format(DortaTra.Core.Strings.DataSetTypeNameSummationCounts, sComponent);
                }
                if (sbComponents.Length > 0)
                {
                    sbComponents.Append(sNameSeparator);
                }
                sbComponents.Append(sComponent);
            }

            // The aggregate type name is added whatever the four flags say, so even with every
            // flag false an aggregate data set's name is its aggregate type name.
            if (cfgDataSet.IsAggregateData())
            {
                //Add time component for aggregate data - as last item
                sComponent = cfgDataSet.DataSetKey.AggregateType.Name;
                if (sComponent.Length > 0)
                {
                    if (sbComponents.Length > 0)
                    {
                        sbComponents.Append(sNameSeparator);
                    }
                    sbComponents.Append(sComponent);
                }
            }
            return sbComponents.ToString();
        }
    }
}
