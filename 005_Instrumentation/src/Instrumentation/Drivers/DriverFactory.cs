/*
 * Maps driver type IDs to display names, to default configurations and to new driver instances,
 * and turns stored parameter strings into readable text. MakeConfig fills a new ConfigDriver's
 * parameter collection with per-type default strings, such as sample times, position maps and
 * analog channel settings. GetParamValueName later shows those strings for display, for example as
 * durations or as status, data type and unit names. Each overload that takes a DriverType simply
 * forwards its ID.
 */
using System;
using DortaTra.DataStructures;
using DortaTra.DataStructures.DataSets;
using DortaTra.DataStructures.Instrumentation.Drivers;
using DortaTra.DataStructures.Statuses;
using DortaTra.Core;
using Instrumentation.Drivers.Lorledor;
using DortaTra.Instrumentation.Drivers.Lorledor.DataCollector;
using DortaTra.Database.Statuses;

namespace Instrumentation.Drivers
{
    public class DriverFactory
    {
        /// <summary>
        /// The private constructor prevents instances, so every member is used through the class
        /// name.
        /// </summary>
        private DriverFactory()
        {
        }

        /// <summary>
        /// Returns the display text for a parameter value chosen by the key's name, and falls back
        /// to the raw value when the key does not match or the conversion fails.
        /// </summary>
        public static string GetParamValueName(String sParamKey, String sParamValue)
        {
            // A null value gives an empty string, and a null key returns the value unchanged.
            string sName = "";
            if (sParamValue != null) sName = sParamValue;
            if (sParamKey != null && sParamValue != null)
            {
                // These keys hold whole seconds, which are shown as a TimeSpan.
                if (sParamKey.Equals("sample_time") || sParamKey.Equals("hold_time") || sParamKey.Equals("purge_time"))
                {
                    Int32 iTime = 0;
                    if (Int32.TryParse(sParamValue, out iTime))
                    {
                        // Example: "sample_time" with "600", as MakeConfig sets for the mini
                        // manifold, becomes "00:10:00"; a value that does not parse stays as it
                        // is.
                        TimeSpan time = new TimeSpan(0, 0, iTime);
                        sName = time.ToString();
                    }
                }
                else if (sParamKey.EndsWith("_status"))
                {
                    CurrentStateStatus status;
                    StatusKey statusKey = null;
                    // Keys such as "relay_01_status" go here; the raw value is kept if it does not
                    // parse as a StatusKey or matches no known state status.
                    if (StatusKey.TryParse(sParamValue, ref statusKey))
                    {
                        status = StatusServices.AllStateStatuses.GetItemByStatusKey(statusKey);
                        if (status != null)
                            sName = status.Name;
                    }
                }
                else if (sParamKey.EndsWith("_data_type"))
                {
                    // Matches keys such as "analog_01_data_type"; this branch comes before the
                    // units check, so a data type key never reaches it.
                    DataType type = new DataType(sParamValue);
                    sName = type.Name;
                }
                else if (sParamKey.EndsWith("_units"))
                {
                    // Matches keys such as "analog_01_data_units", which end in "_units", and
                    // shows the long unit name.
                    Units units = new Units(sParamValue);
                    sName = units.NameLong;
                }
            }
            return sName;
        }

        public static String GetDriverName(DriverType typeDriver)
        {
            return GetDriverName(typeDriver.ID);
        }

        public static String GetDriverName(DriverTypeID iDriverTypeID)
        {
            string sName = "";
            // Only the eight real-time Lorledor types have names; every other ID, including the
            // detect, download, ICP DAS and ApexZ types, returns an empty string.
            switch (iDriverTypeID)
            {
                case DriverTypeID.RtLorledorApc:
                    sName = Strings.DriverTypeLorledorApc;
                    break;

                case DriverTypeID.RtLorledorApcCEMS: 
                    sName = Strings.DriverTypeLorledorApcCEMS;
                    break;
                // The full-size manifold controller takes the 32-position name and the mini
                // controller the 6-position one, which matches the position counts MakeConfig
                // gives them.
                case DriverTypeID.RtLorledorManifoldController: 
                    sName = Strings.DriverTypeLorledorManifold32Controller;   
                    break;
                case DriverTypeID.RtLorledorMiniManifoldController: 
                    sName = Strings.DriverTypeLorledorManifold6Controller;
                    break;
                case DriverTypeID.RtLorledorMiniMultiplexer: 
                    sName = Strings.DriverTypeLorledorMiniMultiplexer;
                    break;
                case DriverTypeID.RtLorledorAmcManifoldController: 
                    sName = Strings.DriverTypeLorledorAmcManifoldController;
                    break;
                case DriverTypeID.RtLorledorActiveCountSampler: 
                    sName = Strings.DriverTypeLorledorActiveCountSampler;
                    break;
                case DriverTypeID.RtLorledorToc:
                    sName = Strings.DriverTypeLorledorToc;
                    break;
                default: 
                    sName = "";
                    break;
            }
           
            return sName;
        }

        public static ConfigDriver MakeConfig(DriverType typeDriver)
        {
            return MakeConfig(typeDriver.ID);
        }

        /// <summary>
        /// Builds a config that is not shared, with its DriverType set and the default parameters
        /// for that type; IDs without a case get no parameters at all.
        /// </summary>
        public static ConfigDriver MakeConfig(DriverTypeID iDriverTypeID)
        {
            // --------------------------------------------------------------------

            ConfigDriver cfgDriver       = null;
            string       sParamKey;
            int          i               = 0;

            // --------------------------------------------------------------------

            cfgDriver = new ConfigDriver();
            if (cfgDriver == null)
                return null;

            // Without a parameter collection no defaults can be stored, so the config is dropped
            // and null is returned.
            if (cfgDriver.Parameters == null)
                return null;

            cfgDriver.DriverType = new DriverType(iDriverTypeID);
            cfgDriver.Shared = false;

            // All values are stored as strings; later numeric and status meanings are read from
            // the key names, as in GetParamValueName.
            ConfigDriverParamCollection colParams = cfgDriver.Parameters;

            // --------------------------------------------------------------------

            switch (iDriverTypeID)
            {
                case DriverTypeID.RtLorledorApc:
                case DriverTypeID.RtLorledorApcCEMS:

                    // Times are whole seconds, and Convert.ToByte(false).ToString() stores the
                    // flag as "0".
                    colParams.set_Param("hold_time", 0.ToString());
                    colParams.set_Param("sample_time", 60.ToString());
                    colParams.set_Param("portable_enable", Convert.ToByte(false).ToString());
                    colParams.set_Param("one_sec_data_update", Convert.ToByte(false).ToString());
                    break;

                case DriverTypeID.RtLorledorActiveCountSampler:
                    colParams.set_Param("hold_time", 0.ToString());
                    colParams.set_Param("sample_time", 60.ToString());
                    colParams.set_Param(DriverRtLorledorActiveCountSampler.ParamNumberOfCyclesKey, DriverRtLorledorActiveCountSampler.ParamNumberOfCyclesDefault.ToString());
                    // The invariant culture keeps the decimal separator a period, so the value is
                    // always "1.000" whatever the machine's locale.
                    colParams.set_Param(DriverRtLorledorActiveCountSampler.ParamSampleVolumeKey, (1.0).ToString("0.000", System.Globalization.CultureInfo.InvariantCulture));
                    break;

                case DriverTypeID.RtLorledorAmcManifoldController:
                    // Each of the 32 positions maps to the location with the same number; {0:00}
                    // pads the number, so i = 7 gives "position_07_location" = "7".
                    for (i = 1; i <= 32; i++)
                    {
                        sParamKey = String.Format("position_{0:00}_location", i);
                        colParams.set_Param(sParamKey, i.ToString());
                    }
                    break;

                case DriverTypeID.RtLorledorManifoldController:
                    for (i = 1; i <= 32; i++)
                    {
                        sParamKey = String.Format("position_{0:00}_location", i);
                        colParams.set_Param(sParamKey, i.ToString());
                    }
                    break;

                case DriverTypeID.RtLorledorMiniManifoldController:
                    // The purge, hold and sample times are in seconds; 600 is shown as ten
                    // minutes.
                    colParams.set_Param("purge_time", 15.ToString());
                    colParams.set_Param("hold_time", 0.ToString());
                    colParams.set_Param("sample_time", 600.ToString()); 
                    // Six positions, each with a location and a sequence slot, both set to i, so
                    // the default sequence runs the positions 1 to 6 in order.
                    for (i = 1; i <= 6; i++)
                    {
                        sParamKey = String.Format("position_{0:00}_location", i);
                        colParams.set_Param(sParamKey, i.ToString());
                        sParamKey = String.Format("sequence_{0:00}_position", i);
                        colParams.set_Param(sParamKey, i.ToString());
                    }
                    break;

                case DriverTypeID.RtLorledorMiniMultiplexer:
                    colParams.set_Param("sample_time", 60.ToString());
                    // Four analog inputs, each with seven keys, followed by four relay status
                    // keys, so 33 parameters in all including sample_time.
                    for (i = 1; i <= 4; i++)
                    {
                        sParamKey = String.Format("analog_{0:00}_device", i);
                        // Each channel starts with no device and location "0".
                        colParams.set_Param(sParamKey, "-None-");
                        sParamKey = String.Format("analog_{0:00}_record_at_instrument_location", i);
                        colParams.set_Param(sParamKey, Eval.IIf(true, "1", "0"));
                        sParamKey = String.Format("analog_{0:00}_location", i);
                        colParams.set_Param(sParamKey, "0");
                        sParamKey = String.Format("analog_{0:00}_data_min", i);
                        // The default scale runs from 0.000 to 100.000, written in the invariant
                        // culture.
                        colParams.set_Param(sParamKey, (0.0).ToString("0.000", System.Globalization.CultureInfo.InvariantCulture));
                        sParamKey = String.Format("analog_{0:00}_data_max", i);
                        colParams.set_Param(sParamKey, (100.0).ToString("0.000", System.Globalization.CultureInfo.InvariantCulture));
                        sParamKey = String.Format("analog_{0:00}_data_type", i);
                        // The data type and units start as None and are shown through
                        // GetParamValueName's "_data_type" and "_units" branches.
                        colParams.set_Param(sParamKey, DataTypes.None.ToString());
                        sParamKey = String.Format("analog_{0:00}_data_units", i);
                        colParams.set_Param(sParamKey, UnitTypes.None.ToString());
                    }
                    // The relay keys are numbered 01 to 04 and start with no status.
                    sParamKey = String.Format("relay_{0:00}_status", 1);
                    colParams.set_Param(sParamKey, String.Empty);
                    sParamKey = String.Format("relay_{0:00}_status", 2);
                    colParams.set_Param(sParamKey, String.Empty);
                    sParamKey = String.Format("relay_{0:00}_status", 3);
                    colParams.set_Param(sParamKey, String.Empty);
                    sParamKey = String.Format("relay_{0:00}_status", 4);
                    colParams.set_Param(sParamKey, String.Empty);
                    break;

                case DriverTypeID.RtLorledorToc:
                    colParams.set_Param("hold_time", 0.ToString());
                    colParams.set_Param("portable_enable", Convert.ToByte(false).ToString());
                    break;

                // The detect and download types get a typed config with an empty parameter
                // collection.
                case DriverTypeID.DetectLorledorStar:
                    break;

                case DriverTypeID.DownloadLorledorStar:
                    break;

                case DriverTypeID.RtIcpDas7017:
                    colParams.set_Param("sample_time", 60.ToString());
                    // The channel count comes from the driver class, so these keys follow that
                    // constant; they are the same as the multiplexer's keys without the "_device"
                    // key.
                    for (i = 1; i <= DriverRtIcpDas7017.AnalogChannelCount; i++)
                    {
                        sParamKey = String.Format("analog_{0:00}_record_at_instrument_location", i);
                        colParams.set_Param(sParamKey, Eval.IIf(true, "1", "0"));
                        sParamKey = String.Format("analog_{0:00}_location", i);
                        colParams.set_Param(sParamKey, "0");
                        sParamKey = String.Format("analog_{0:00}_data_min", i);
                        colParams.set_Param(sParamKey, (0.0).ToString("0.000", System.Globalization.CultureInfo.InvariantCulture));
                        sParamKey = String.Format("analog_{0:00}_data_max", i);
                        colParams.set_Param(sParamKey, (100.0).ToString("0.000", System.Globalization.CultureInfo.InvariantCulture));
                        sParamKey = String.Format("analog_{0:00}_data_type", i);
                        colParams.set_Param(sParamKey, DataTypes.None.ToString());
                        sParamKey = String.Format("analog_{0:00}_data_units", i);
                        colParams.set_Param(sParamKey, UnitTypes.None.ToString());
                    }
                    break;

                case DriverTypeID.RtIcpDas7045:
                    colParams.set_Param("sample_time", 60.ToString());
                    // Relay keys are one-based, "relay_01_status" to "relay_16_status", as the
                    // driver and its setup form read them.
                    for (ushort u = 1; u <= DriverRtIcpDas7045.DigitalOutChannelCount; u++)
                    {
                        sParamKey = String.Format("relay_{0:00}_status", u);
                        colParams.set_Param(sParamKey, String.Empty);
                    }
                    break;
                case DriverTypeID.RtLorledorApexZ:
                    colParams.set_Param("sample_time", 60.ToString());
                    colParams.set_Param("hold_time", 0.ToString());
                    break;
                default:
                    break;
            }

            // For IDs that have no case, the config still carries its DriverType but has no
            // parameters.
            return cfgDriver;
        }

        public static Driver MakeDriver(DriverType typeDriver)
        {
            return MakeDriver(typeDriver.ID);
        }

        /// <summary>
        /// Lorledor1 and Lfi1 share one driver class; unknown types return null, so callers must check.
        /// </summary>
        public static Driver MakeDriver(DriverTypeID iDriverTypeID)
        {

            // Each instance is made with its parameterless constructor, so no ConfigDriver is
            // attached here.
            switch (iDriverTypeID)
            {
                case DriverTypeID.RtLorledorApc:
                    return new DriverRtLorledorApc();

                // ApcCEMS builds the same class as Apc, matching MakeConfig, which gives both
                // types the same four parameters.
                case DriverTypeID.RtLorledorApcCEMS:
                    return new DriverRtLorledorApc();

                case DriverTypeID.RtLorledorAmcManifoldController:
                    return new DriverRtLorledorAmcManifoldController();

                case DriverTypeID.RtLorledorManifoldController:
                    return new DriverRtLorledorManifoldController();

                case DriverTypeID.RtLorledorMiniManifoldController:
                    return new DriverRtLorledorMiniManifoldController();

                case DriverTypeID.RtLorledorMiniMultiplexer:
                    return new DriverRtLorledorMiniMultiplexer();

                case DriverTypeID.RtLorledorActiveCountSampler:
                    return new DriverRtLorledorActiveCountSampler();

                case DriverTypeID.RtLorledorToc:
                    return new DriverRtLorledorToc();

                case DriverTypeID.DetectLorledorStar:
                    return new DriverDetectLorledorStar();

                case DriverTypeID.DownloadLorledorStar:
                    return new DriverDownloadLorledorStar();

                case DriverTypeID.RtIcpDas7017:
                    return new DriverRtIcpDas7017();

                case DriverTypeID.RtIcpDas7045:
                    return new DriverRtIcpDas7045();

                case DriverTypeID.RtLorledorApexZ:
                    // RtLorledorApexZ maps to DriverRtApexZ, not to a class with Lorledor in its
                    // name.
                    return new DriverRtApexZ();

                default:
                    break;
            }

            // Any ID without a case, the default included, reaches this null return.
            return null;
        }
    }
}
