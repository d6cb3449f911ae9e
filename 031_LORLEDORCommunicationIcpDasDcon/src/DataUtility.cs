using System;
using System.Collections.Generic;
using System.Globalization;
using System.Linq;
using LORLEDOR.Core;

namespace LORLEDOR.Communication.IcpDas.Dcon
{
    /// <summary>
    /// A class that performs basic data utility functionality.
    /// </summary>
    public class DataUtility : IDataUtility
    {
        #region IDataUtility

        /// <summary>
        /// Gets the set of available data configurations.
        /// </summary>
        protected virtual Tuple<string, string, double[]>[] ConfigurationOptions
        {
            get
            {
                return configurationList;
            }
        }

        /// <summary>
        /// Gets/sets a value length for used for analog entries.
        /// </summary>
        protected virtual int AnalogDataLength
        {
            get
            {
                return 7;
            }
        }

        /// <summary>
        /// Gets/sets the length used for analog entries that use 2's complement.
        /// </summary>
        protected virtual int Hex2sComplementLength
        {
            get
            {
                return 4;
            }
        }

        public virtual IDataConfiguration GetDataConfigurationType(string typeCode, DataFormat format)
        {
            // The match ignores case, so "0a" finds "0A". A null typeCode throws, and an unknown
            // code returns null.
            var selection = ConfigurationOptions.FirstOrDefault(c => c.Item1.ToUpper().Equals(typeCode.ToUpper()));
            
            if (selection == null)
            {
                // Unable to find the specified item.
                return null;
            }
            
            // The range pair is picked by the enum value: entry 2*format and the one after it.
            // Format 0 gives the input range, 1 gives percent, and 2 gives hex 2's complement,
            // assuming the enum is numbered that way. A value with no matching pair throws
            // IndexOutOfRange.
            double minimum = selection.Item3[(int)format*2];
            double maximum = selection.Item3[((int)format*2)+1];

            return new Dcon.DataConfiguration()
            {
                Format = format,
                TypeCode = System.Convert.ToByte(typeCode, 16),
                InputType = selection.Item2,
                InputMinimum = selection.Item3[0],
                InputMaximum = selection.Item3[1],
                RangeMinimum = minimum,
                RangeMaximum = maximum,
            };
        }

        public virtual IEnumerable<string> SplitAnalogData(IDataConfiguration dataConfig, string value)
        {
            // Return null if string is not valid.
            IEnumerable<string> output = null;
            if (string.IsNullOrEmpty(value))
            {
                return output;
            }

            try
            {
                var list = new List<string>();
                // Readings are fixed width: 4 hex characters for 2's complement and 7 characters
                // otherwise. If the length is not a multiple of the width, Substring throws and
                // the whole split returns null.
                int splitSize = dataConfig.Format.Equals(DataFormat.Hex2sComplement) ?
                    Hex2sComplementLength : AnalogDataLength;

                for (int i = 0; i < value.Length; i += splitSize)
                {
                    list.Add(value.Substring(i, splitSize));
                }

                output = list;
            }
            catch
            {
                output = null;
            }

            return output;
        }

        public virtual double? ParseAnalogData(IDataConfiguration dataConfig, string value)
        {
            double? output;

            output = null;

            // Is the format 2's complement?
            if (dataConfig.Format.Equals(DataFormat.Hex2sComplement))
            {
                // Yes, convert the value to the appropriate property.
                try
                {
                    // If the range minimum is greater than or equal
                    // to 0, there is no way to receive a negative value
                    if (dataConfig.RangeMinimum >= 0)
                    {
                        // A non-negative range minimum means the 4 hex digits are read as
                        // unsigned, so "FFFF" gives 65535. Otherwise they are read as signed, so
                        // "FFFF" gives -1.
                        output = System.Convert.ToUInt16(value, 16);
                    }
                    else
                    {
                        output = System.Convert.ToInt16(value, 16);
                    }
                }
                catch
                {
                    output = null;
                }
            }
            else
            {
                int intValue = 0;
                double doubleValue = 0;

                // Parsing uses the invariant culture, so "+01.234" reads the same under any
                // locale. The int fallback only succeeds on text that double parsing already
                // accepts, so it never takes effect in practice.
                if (double.TryParse(value, NumberStyles.Float | NumberStyles.AllowThousands, CultureInfo.InvariantCulture, out doubleValue))
                {
                    output = doubleValue;
                }
                else if (Int32.TryParse(value, out intValue))
                {
                    output = intValue;
                }
            }

            return output;
        }

        /// <summary>
        /// This maps a reading in the range units back to input units by linear interpolation. For
        /// type 08 in percent, a reading of 50 gives (50 - -100)/200*20 + -10, which is 5 V. An
        /// equal range minimum and maximum divides by zero and gives infinity or NaN.
        /// </summary>
        public virtual double CalculateInputValue(double value, IDataConfiguration dataConfig)
        {
            //DCON calculation conversion
            double output =  0;
            //formula Y = mX + b (Y = output, m = slope, X = input, b = bias)
            double temp = dataConfig.InputMaximum - dataConfig.InputMinimum;
            double m = dataConfig.RangeMaximum - dataConfig.RangeMinimum;
            output = (value - dataConfig.RangeMinimum)/m;
            output = temp * output;
            output += dataConfig.InputMinimum;

            return output;
        }

        /// <summary>
        /// This rescales linearly between the ranges of two configurations. For type 07, going from
        /// percent to hex, 50% gives 0.5*65535, which is 32767.5. A zero-width starting range
        /// divides by zero.
        /// </summary>
        public virtual double ConvertValueToNewUnit(double value, IDataConfiguration startingConfig, IDataConfiguration targetConfig)
        {
            double output = 0;
            // formula Y = mX + b (Y = output, m = slope, X = input, b = bias)
            double m = targetConfig.RangeMaximum - targetConfig.RangeMinimum;
            double b = startingConfig.RangeMaximum - startingConfig.RangeMinimum;
            output = (value - startingConfig.RangeMinimum)/b;
            output = m * output;
            output += targetConfig.RangeMinimum;

            return output;
        }

        #endregion

        #region Private Data

        /// <summary>
        /// Contains the set of data configurations available.
        /// </summary>
        private Tuple<string, string, double[]>[] configurationList = {
          // Tuple: < Type Code, Type, { Input Min, Input Max, %Min, %Max, Hex 2's Min, Hex 2's Max } >
          new Tuple<string, string, double[]> ("00", "mV", new double[]{-15, 15, -100, 100, -32768, 32767}),
          new Tuple<string, string, double[]> ("01", "mV", new double[]{-50, 50, -100, 100, -32768, 32767}),
          new Tuple<string, string, double[]> ("02", "mV", new double[]{-100, 100, -100, 100, -32768, 32767}),
          new Tuple<string, string, double[]> ("03", "mV", new double[]{-500, 500, -100, 100, -32768, 32767}),
          new Tuple<string, string, double[]> ("04", "V", new double[]{-1, 1, -100, 100, -32768, 32767}),
          new Tuple<string, string, double[]> ("05", "V", new double[]{-2.5, 2.5, -100, 100, -32768, 32767}),
          new Tuple<string, string, double[]> ("06", "mA", new double[]{-20, 20, -100, 100, -32768, 32767}),
          new Tuple<string, string, double[]> ("07", "mA", new double[]{4, 20, 0, 100, 0, 65535}),
          new Tuple<string, string, double[]> ("08", "V", new double[]{-10, 10, -100, 100, -32768, 32767}),
          new Tuple<string, string, double[]> ("09", "V", new double[]{-5, 5, -100, 100, -32768, 32767}),
          new Tuple<string, string, double[]> ("0A", "V", new double[]{-1, 1, -100, 100, -32768, 32767}),
          new Tuple<string, string, double[]> ("0B", "mV", new double[]{-500, 500, -100, 100, -32768, 32767}),
          new Tuple<string, string, double[]> ("0C", "mV", new double[]{-150, 150, -100, 100, -32768, 32767}),
          new Tuple<string, string, double[]> ("0D", "mA", new double[]{-20, 20, -100, 100, -32768, 32767}),
          new Tuple<string, string, double[]> ("0E", "C", new double[]{-210, 760, -27.63, 100, -9054, 32767}),
          new Tuple<string, string, double[]> ("0F", "C", new double[]{-270, 1372, -19.68, 100, -6448, 32767}),
          new Tuple<string, string, double[]> ("10", "C", new double[]{-270, 400, -67.5, 100, -22118, 32767}),
          new Tuple<string, string, double[]> ("11", "C", new double[]{-270, 1000, -27, 100, -8847, 32767}),
          new Tuple<string, string, double[]> ("12", "C", new double[]{0, 1768, 0, 100, 0, 32767}),
          new Tuple<string, string, double[]> ("13", "C", new double[]{0, 1768, 0, 100, 0, 32767}),
          new Tuple<string, string, double[]> ("14", "C", new double[]{0, 1820, 0, 100, 0, 32767}),
          new Tuple<string, string, double[]> ("15", "C", new double[]{-270, 1300, -20.77, 100, -6805, 32767}),
          new Tuple<string, string, double[]> ("16", "C", new double[]{0, 2320, 0, 100, 0, 32767}),
          new Tuple<string, string, double[]> ("17", "C", new double[]{-200, 800, -25, 100, -8192, 32767}),
          new Tuple<string, string, double[]> ("18", "C", new double[]{-200, 100, -100, 50, -32768, 16384}),
          new Tuple<string, string, double[]> ("19", "C", new double[]{-200, 900, -22.22, 100, -7282, 32767}),
          new Tuple<string, string, double[]> ("1A", "mA", new double[]{0, 20, 0, 100, 0, 65535}),
          new Tuple<string, string, double[]> ("1B", "V", new double[]{-150, 150, -100, 100, -32768, 32767}),
          new Tuple<string, string, double[]> ("1C", "V", new double[]{-50, 50, -100, 100, -32768, 32767}),
          new Tuple<string, string, double[]> ("40", "Binary", new double[]{0, 1, 0, 1, 0, 1, 0, 1})
        };

        #endregion
    }
}
