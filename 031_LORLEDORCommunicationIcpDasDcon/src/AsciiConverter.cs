/*
 * Converts between the ASCII text fields exchanged with Dcon devices and typed values. The
 * conversion is chosen by the setting's DataType and, within a type, by its Name. ConvertAscii
 * reads device text into ints, uints, doubles, booleans, timestamps, channel lists or
 * configuration objects. ConvertToAscii writes typed values back as hex, decimal or fixed-format
 * text. Analog text is split and parsed through the IDataUtility the constructor creates, and the
 * two configuration kinds are handed to ModuleConfiguration and WatchdogConfiguration. Both
 * directions return null on an unrecognised setting, an unmatched type or any exception.
 */
using System;
using System.Collections.Generic;
using System.Linq;
using LORLEDOR.DataStructures;
using LORLEDOR.Core;

namespace LORLEDOR.Communication.IcpDas.Dcon
{
    /// <summary>
    /// A service for converting ASCII data into LORLEDOR data classes.
    /// </summary>
    public class AsciiConverter : IAsciiConverter
    {
        #region Protected Members

        /// <summary>
        /// Gets/sets the DataUtility object.
        /// <remarks>
        /// Used for conversion operations.
        /// </remarks>
        /// </summary>
        protected IDataUtility utility;

        #endregion

        #region Constructor

        /// <summary>
        /// Default constructor.
        /// </summary>
        public AsciiConverter()
        {
            // Instantiate used compoenents.
            utility = new DataUtility();
        }

        #endregion

        #region IAsciiConverter

        /// <summary>
        /// Reads one ASCII field into the typed value the setting names. Types are matched with
        /// exact Type equality, so a DataType that derives from or implements a listed type falls
        /// through every branch and yields null.
        /// </summary>
        public virtual object ConvertAscii(IDataConfiguration configuration, ISetting setting, string data)
        {
            // Only Dcon settings carry the DataType and Name used to pick a conversion; anything
            // else returns null at once.
            var conversion = setting as IDconSetting;
            if (conversion == null)
            {
                return null;
            }

            try
            {
                object output = null;

                if (conversion.DataType.Equals(typeof(IBitmap)) ||
                    conversion.DataType.Equals(typeof(INibble)) ||
                    conversion.DataType.Equals(typeof(int)))
                {
                    int convert = 0;
                    // The protocol field arrives as binary digits, so "10" reads as 2; more than
                    // eight binary digits throws and ends in null.
                    if (conversion.Name.Equals("Communication Protocol"))
                    {
                        // The communciation protocol specified is either the first or second bit.
                        convert = System.Convert.ToSByte(data, 2);
                    }
                    else
                    {
                        // Up to four hex digits are read as a signed 16-bit value, so "FFFF"
                        // becomes -1 and "7FFF" becomes 32767; five or more digits use the 32-bit
                        // reader, where "0001FFFF" becomes 131071.
                        convert = data.Length > 4 ? System.Convert.ToInt32(data, 16) : System.Convert.ToInt16(data, 16);
                    }
                    output = convert;
                }
                else if (conversion.DataType.Equals(typeof(uint)))
                {
                    if (conversion.Name.Equals("Sample Time"))
                    {
                        // Sample Time and Buffer Command are decimal text, unlike the other uint
                        // fields, so "060" reads as 60.
                        output = System.Convert.ToUInt16(data);
                    }
                    else if (conversion.Name.Equals("Buffer Command"))
                    {
                        output = System.Convert.ToUInt16(data);
                    }
                    else if (conversion.Name.Equals("Buffer Status"))
                    {
                        output = System.Convert.ToUInt32(data, 16);
                    }
                    else if (conversion.Name.ToLowerInvariant().Contains("index"))
                    {
                        // Any name containing "index", in any case, reads up to eight hex digits,
                        // so "0000010A" is 266.
                        output = System.Convert.ToUInt32(data, 16);
                    }
                    else
                    {
                        // Remaining uint fields are read as at most four hex digits and widened,
                        // so "FFFF" is 65535 rather than -1.
                        output = (uint)System.Convert.ToUInt16(data, 16);
                    }
                }
                else if (conversion.DataType.Equals(typeof(double)))
                {
                    // The utility returns a nullable double, so unparsable text boxes as null.
                    output = utility.ParseAnalogData(configuration, data);
                }
                else if (conversion.DataType.Equals(typeof(bool)))
                {
                    // Only the exact text "1" is true; "01", " 1" and "0" all give false.
                    output = data.Equals("1") ? true : false;
                }
                else if (conversion.DataType.Equals(typeof(string)))
                {
                    output = data;
                }
                else if (conversion.DataType.Equals(typeof(DateTimeOffset)))
                {
                    const string format = "yyyyMMddHHmmss";
                    // The text must be exactly fourteen digits in this order. The parsed DateTime
                    // carries no zone, so the cast to DateTimeOffset applies the machine's local
                    // offset.
                    output = (DateTimeOffset)DateTime.ParseExact(data, format, null);
                }
                else if (conversion.DataType.Equals(typeof(IList<KeyValuePair<int, double>>)))
                {
                    if (conversion.Name.Equals("Buffer Data"))
                    {
                        // 192 characters of data and an 8 character time stamp.
                        if (data.Length != 200)
                        {
                            return null;
                        }

                        // Parse the time stamp.
                        var timestampSeconds = int.Parse(data.Substring(192, 8), System.Globalization.NumberStyles.HexNumber);
                        // The last eight characters are hex seconds added to the Unix epoch start,
                        // so "0000003C" moves it forward by 60 seconds; the 192-character body is
                        // split separately.
                        DateTime unixStart = new DateTime(1970, 1, 1);
                        DateTime startTime = unixStart.AddSeconds(timestampSeconds);

                        // Trim the data and parse it.
                        data = data.Substring(0, 192);

                        var list = new List<KeyValuePair<int, double>>();
                        // With the 2's complement format, the body splits into 48 four-character
                        // pieces; other formats split by seven characters. A length that is not a
                        // multiple of the split size makes the split return null, which throws at
                        // ToArray and ends in the catch with null.
                        var splits = utility.SplitAnalogData(configuration, data).ToArray();
                        for (int i = 0; i < splits.Count(); ++i)
                        {
                            var parsedValue = utility.ParseAnalogData(configuration, splits[i]);
                            // Only every third piece is kept, and its index divided by three
                            // becomes the channel key, so pieces 0, 3, ..., 45 become channels 0
                            // to 15. Pieces that fail to parse are skipped, leaving gaps in the
                            // keys.
                            if (i % 3 == 0 && parsedValue.HasValue)
                            {
                                list.Add(new KeyValuePair<int, double>(i / 3, parsedValue.Value));
                            }
                        }

                        // The buffer result is a dictionary rather than the list the DataType
                        // names, so callers must look up "TimeStamp" and "ChannelList".
                        output = new Dictionary<string, object>()
                        {
                            { "TimeStamp", startTime },
                            { "ChannelList", list },
                        };
                    }
                    else
                    {
                        var list = new List<KeyValuePair<int, double>>();
                        // Here each piece's position is its channel key, so a failed parse at
                        // position 2 leaves keys 0, 1 and 3. Empty data makes the split return
                        // null, and ToArray then throws into the catch.
                        var splits = utility.SplitAnalogData(configuration, data).ToArray();
                        for (int i = 0; i < splits.Count(); ++i)
                        {
                            var parsedValue = utility.ParseAnalogData(configuration, splits[i]);
                            if (parsedValue.HasValue)
                            {
                                list.Add(new KeyValuePair<int, double>(i, parsedValue.Value));
                            }
                        }
                        output = list;
                    }
                }
                else if (conversion.DataType.Equals(typeof(IModuleConfiguration)))
                {
                    // Parse the module configuration here.
                    output = ParseModuleConfiguration(data);
                }
                else if (conversion.DataType.Equals(typeof(IWatchdogConfiguration)))
                {
                    // Parse the watchdog configuration here.
                    output = ParseWatchdogConfiguration(data);
                }

                // A type with no branch leaves output null.
                return output;
            }
            catch (Exception)
            {
                // Any exception can throw us off the rails.
                return null;
            }
        }

        /// <summary>
        /// Writes a typed value back as the ASCII text a Dcon command expects, using the same type
        /// and name dispatch as ConvertAscii. A value of the wrong runtime type fails its cast, and
        /// the catch turns that into null.
        /// </summary>
        public virtual string ConvertToAscii(IDataConfiguration configuration, ISetting setting, object value)
        {
            var conversion = setting as IDconSetting;
            if (conversion == null)
            {
                return null;
            }

            try
            {
                string output = null;

                if (conversion.DataType.Equals(typeof(IBitmap))
                    || conversion.DataType.Equals(typeof(INibble))
                    || conversion.DataType.Equals(typeof(int)))
                {
                    int parsed;

                    if (conversion.DataType.Equals(typeof(IBitmap)))
                    {
                        var bitmap = value as IBitmap;
                        // A value that is not an IBitmap makes bitmap null, so reading Data throws
                        // and the call returns null.
                        parsed = bitmap.Data;

                        if (conversion.Name.Equals("Communication Protocol"))
                        {
                            // Should only need the first bit.
                            parsed = parsed & 1;
                            // Masking keeps bit 0 only, so Data 3 is written as "1" and Data 2 as
                            // "0".
                            output = System.Convert.ToString(parsed, 2);
                        }
                        else if (conversion.Name.Equals("Watchdog Status")
                            || conversion.Name.Equals("Power On Value")
                            || conversion.Name.Equals("Safe Value"))
                        {
                            // This was a non-resettable bitmap option so do not generate a value.
                            output = string.Empty;
                        }
                        else
                        {
                            // Convert to a hex value of 2, 4 or 8 chars in length.
                            if (bitmap.Options.Count > 16)
                            {
                                // The width follows the option count: more than 16 options gives
                                // eight hex digits, 9 to 16 gives four, and 8 or fewer gives two.
                                output = parsed.ToString("X8");
                            }
                            else if (bitmap.Options.Count > 8)
                            {
                                // The short cast keeps the low 16 bits, so 0x12345 is written as
                                // "2345".
                                output = ((short)parsed).ToString("X4");
                            }
                            else
                            {
                                // The byte cast drops the high bits, so Data 0x1A5 with eight
                                // options is written as "A5".
                                output = ((byte)parsed).ToString("X2");
                            }
                        }
                    }
                    else if (!conversion.DataType.Equals(typeof(INibble)))
                    {
                        // Plain ints get at least four hex digits, so 10 becomes "000A" and 70000
                        // becomes "11170". INibble has no branch here and returns null.
                        parsed = (int)value;
                        output = parsed.ToString("X4");
                    }
                }
                else if (conversion.DataType.Equals(typeof(uint)))
                {
                    if (conversion.Name.Equals("Buffer Command")
                        || conversion.Name.Equals("Buffer Overwrite"))
                    {
                        output = value.ToString();
                    }
                    else if (conversion.Name.Equals("Sample Time"))
                    {
                        // Seconds are written in decimal, padded to three characters, so 5 seconds
                        // becomes "005" and 120 stays "120".
                        output = ((TimeSpan)value).TotalSeconds.ToString().PadLeft(3, '0');
                    }
                    else if (conversion.Name.Equals("Reading Index"))
                    {
                        // Reading Index takes eight hex digits, so 266 is "0000010A"; other uint
                        // fields take four.
                        output = ((uint)value).ToString("X8");
                    }
                    else
                    {
                        output = ((uint)value).ToString("X4");
                    }
                }
                else if (conversion.DataType.Equals(typeof(DateTimeOffset)))
                {
                    const string format = "yyyyMMddHHmmss";
                    // Uses the same fourteen-digit layout that ConvertAscii parses, taken from the
                    // value's own clock time with no offset written.
                    output = ((DateTimeOffset)value).ToString(format);
                }
                else if (conversion.DataType.Equals(typeof(double)))
                {
                    // This exception is caught just below, so callers receive null for double
                    // values.
                    throw new NotImplementedException("Error: Currently no implementation for converting doubles as they aren't written to the dcon devices.");
                }
                else if (conversion.DataType.Equals(typeof(bool)))
                {
                    // Matches ConvertAscii, which treats only "1" as true.
                    output = (bool)value ? "1" : "0";
                }
                else if (conversion.DataType.Equals(typeof(string)))
                {
                    output = (string)value;
                }
                else if (conversion.DataType.Equals(typeof(IList<KeyValuePair<int, double>>)))
                {
                    // Caught below like the double case, so channel lists also produce null.
                    throw new NotImplementedException("Error: Currently no implementation for converting double lists as they aren't written to the dcon devices.");
                }
                else if (conversion.DataType.Equals(typeof(IModuleConfiguration)))
                {
                    // Encode the module configuration here.
                    output = EncodeModuleConfiguration(value as IModuleConfiguration);
                }
                else if (conversion.DataType.Equals(typeof(IWatchdogConfiguration)))
                {
                    // Encode the watchdog configuration here.
                    output = EncodeWatchdogConfiguration(value as IWatchdogConfiguration);
                }

                return output;
            }
            catch (Exception)
            {
                // Any exception can throw us off the rails.
                return null;
            }
        }

        #endregion

        #region Module Configuration

        /// <summary>
        /// Parses a raw Dcon data entry string into a Module LORLEDOR data class.
        /// </summary>
        /// <param name="data"></param>
        /// <returns></returns>
        protected virtual IModuleConfiguration ParseModuleConfiguration(string data)
        {
            ModuleConfiguration configuration = new ModuleConfiguration();
            // Load fills the new object from the text using the utility. A false result means the
            // text was rejected, and null is returned instead of a partial configuration.
            if (!configuration.Load(utility, data))
            {
                // Invalid data.
                return null;
            }
            return configuration;
        }

        /// <summary>
        /// Converts a LORLEDOR defined module configuration into a raw Dcon data entry string.
        /// </summary>
        /// <param name="data"></param>
        /// <returns></returns>
        protected virtual string EncodeModuleConfiguration(IModuleConfiguration data)
        {
            // Only the concrete ModuleConfiguration can be encoded, with its ToString supplying
            // the text; other implementations of the interface yield null.
            ModuleConfiguration configuration = data as ModuleConfiguration;
            if (configuration == null)
            {
                return null;
            }

            return configuration.ToString();
        }

        #endregion

        #region Watchdog Configuration

        /// <summary>
        /// Parses a raw Dcon data entry string into a Watchdog LORLEDOR data class.
        /// </summary>
        /// <param name="data"></param>
        /// <returns></returns>
        protected virtual IWatchdogConfiguration ParseWatchdogConfiguration(string data)
        {
            WatchdogConfiguration configuration = new WatchdogConfiguration();
            // Unlike the module case, Load needs no utility here; a false result gives null.
            if (!configuration.Load(data))
            {
                // Invalid data.
                return null;
            }
            return configuration;
        }

        /// <summary>
        /// Converts a LORLEDOR defined watchdog configuration into a raw Dcon data entry string.
        /// </summary>
        /// <param name="data"></param>
        /// <returns></returns>
        protected virtual string EncodeWatchdogConfiguration(IWatchdogConfiguration data)
        {
            // Only the concrete WatchdogConfiguration is encoded, through its ToString; anything
            // else, including null, gives null.
            WatchdogConfiguration configuration = data as WatchdogConfiguration;
            if (configuration == null)
            {
                return null;
            }

            return configuration.ToString();
        }

        #endregion
    }
}
