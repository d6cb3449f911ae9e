#region Using Directives

using System;
using System.Collections.Generic;
using System.Collections.ObjectModel;
using System.Diagnostics.CodeAnalysis;
using System.Globalization;
using System.IO.Ports;
using System.Reflection;

using ResourceServices = Bribelio.Instrumentation.ResourceServices;

using Strings = Bribelio.Instrumentation.Strings;

#endregion

namespace Bribelio.Instrumentation
{
    /// <summary>
    /// Wraps System.IO.Ports.StopBits together with its numeric bit count. A default(StopBits)
    /// holds enum value 0, numeric 0 and a null invariant string, and is not one of the defined
    /// values.
    /// </summary>
    public struct StopBits : IComparable<StopBits>
    {
        //
        // Object instances
        //

        /// <summary>
        /// Represents a 1-bit stop signal.
        /// </summary>
        public static readonly StopBits One = 
            new StopBits(System.IO.Ports.StopBits.One, 1.0F);

        /// <summary>
        /// Represents a 1.5-bit stop signal.
        /// </summary>
        public static readonly StopBits OnePointFive = 
            new StopBits(System.IO.Ports.StopBits.OnePointFive, 1.5F);

        /// <summary>
        /// Represents a 2-bit stop signal.
        /// </summary>
        public static readonly StopBits Two = 
            new StopBits(System.IO.Ports.StopBits.Two, 2.0F);


        //
        // Constructor
        //
        private StopBits(System.IO.Ports.StopBits enumValue, Single floatValue)
        {
            m_enumValue = enumValue;
            m_floatValue = floatValue;
            // Computed once per instance with "0.#", giving "1", "1.5" and "2".
            m_invariantString = m_floatValue.ToString(NumericValueFormatString, CultureInfo.InvariantCulture);
        }


        #region Accessors and methods


        /// <summary>
        /// Returns the text string as it
        /// appears in the current locale.
        /// </summary>
        public string Name
        {
            get { return ToString(); }
        }

        /// <summary>
        /// Returns the text string as it
        /// appears in the current locale.
        /// </summary>
        public override string ToString()
        {
            return ToString(CultureInfo.CurrentUICulture);
        }

        /// <summary>
        /// Returns the text string as it
        /// appears in the specified locale.
        /// </summary>
        [SuppressMessage("Microsoft.Design", "CA1011:ConsiderPassingBaseTypesAsParameters")]
        public string ToString(CultureInfo culture)
        {
            // A null culture falls back to the current UI culture. For example, a culture with a
            // comma decimal separator shows 1.5 as "1,5".
            if (culture == null) culture = CultureInfo.CurrentUICulture;
            return m_floatValue.ToString(NumericValueFormatString, culture);
        }

        /// <summary>
        /// Returns the invariant text string.
        /// </summary>
        public string ToInvariantString()
        {
            // Returns null for a default instance, since the constructor never ran.
            return m_invariantString;
        }

        /// <summary>
        /// Returns the enumeration value.
        /// </summary>
        public System.IO.Ports.StopBits ToEnumeratedValue()
        {
            return m_enumValue;
        }

        /// <summary>
        /// Returns the numeric value.
        /// </summary>
        public Single ToNumericValue()
        {
            return m_floatValue;
        }


        /// <summary>
        /// Returns a hash code for this object.
        /// </summary>
        public override Int32 GetHashCode()
        {
            return m_enumValue.GetHashCode();
        }

        /// <summary>
        /// Returns true if this object equals the given value.
        /// </summary>
        public Boolean Equals(StopBits value)
        {
            // Equality uses only the enum value; the float value is not compared.
            return Equals(value.m_enumValue);
        }

        /// <summary>
        /// Returns true if this object equals the given value.
        /// </summary>
        public Boolean Equals(System.IO.Ports.StopBits value)
        {
            // Because of this overload, Equals(object) also returns true for a boxed matching
            // System.IO.Ports.StopBits. The reverse call on the enum does not.
            return m_enumValue.Equals(value);
        }

        /// <summary>
        /// Returns true if this object equals the given value.
        /// </summary>
        public override Boolean Equals(Object obj)
        {
            if (obj == null) return false;

            if (obj is StopBits)
                return Equals((StopBits)obj);
            if (obj is System.IO.Ports.StopBits)
                return Equals((System.IO.Ports.StopBits)obj);

            return false;
        }


        /// <summary>
        /// Returns true when the objects have equal values.
        /// </summary>
        public static Boolean Equals(StopBits value1, StopBits value2)
        {
            return value1.Equals(value2);
        }

        /// <summary>
        /// Returns true when the objects have equal values.
        /// </summary>
        public static bool operator ==(StopBits value1, StopBits value2)
        {
            return value1.Equals(value2);
        }

        /// <summary>
        /// Returns false when the objects have equal values.
        /// </summary>
        public static bool operator !=(StopBits value1, StopBits value2)
        {
            return !value1.Equals(value2);
        }


        /// <summary>
        /// Compares values of the object.
        /// </summary>
        public Int32 CompareTo(StopBits other)
        {
            // Ordering follows the numeric value, so One < OnePointFive < Two.
            return m_floatValue.CompareTo(other.m_floatValue);
        }

        /// <summary>
        /// Compares values of the object to some other value.
        /// </summary>
        public static Int32 Compare(StopBits value1, StopBits value2)
        {
            return value1.CompareTo(value2);
        }


        /// <summary>
        /// Returns true when the value 1 greater than (to the right of) value 2.
        /// </summary>
        public static bool operator >(
            StopBits value1,
            StopBits value2
        )
        {
            return value1.CompareTo(value2) > 0;
        }

        /// <summary>
        /// Returns true when the value 1 less than (to the left of) value 2.
        /// </summary>
        public static bool operator <(
            StopBits value1,
            StopBits value2
        )
        {
            return value1.CompareTo(value2) < 0;
        }


        /// <summary>
        /// Returns the object that wraps the given System.Enum value.
        /// </summary>
        /// <param name="value">Enumeration value to wrap.</param>
        /// <remarks>
        /// Throws NotSupportedException if no object defined for given value.
        /// </remarks>
        public static StopBits From(System.IO.Ports.StopBits value)
        {
            // Linear search over the defined values. System.IO.Ports.StopBits.None, or any
            // undefined value, falls through to the exception.
            foreach (StopBits infoTypes in Collection)
            {
                if (infoTypes.Equals(value)) return infoTypes;
            }
            // For an undefined enum value, GetName returns null and the quoted name in the message
            // is empty.
            throw new NotSupportedException("Enum value '" +
                Enum.GetName(value.GetType(), value) +
                "' is not supported by the StopBits structure.");
        }

        /// <summary>
        /// Parses the given value.
        /// </summary>
        public static Boolean TryParse(
            String text, out StopBits result
        )
        {
            // Uses the UI culture, not CurrentCulture, for the decimal separator.
            return TryParse(text, CultureInfo.CurrentUICulture, out result);
        }

        /// <summary>
        /// Parses the given value.
        /// </summary>
        public static Boolean TryParse(
            String text,
            IFormatProvider provider,
            out StopBits result
        )
        {
            Single floatValue;
            // Null or unparsable text skips the loop and returns false. NumberStyles.Float accepts
            // surrounding whitespace, a sign and an exponent.
            if (Single.TryParse(text, System.Globalization.NumberStyles.Float,
                provider, out floatValue))
            {
                // Matching compares text rounded by "0.#" instead of comparing floats directly.
                // For example, "1.50" matches OnePointFive, "1.04" matches One, and "3" matches
                // nothing.
                String valueString = floatValue.ToString(NumericValueFormatString, provider);
                foreach (StopBits objectType in Collection)
                {
                    if (objectType.ToNumericValue().ToString(NumericValueFormatString, provider).Equals(valueString))
                    {
                        result = objectType;
                        return true;
                    }
                }
            }
            // On failure the out value is One, not default(StopBits).
            result = StopBits.One; // =default value (bool parse => true or false)
            return false;
        }

        /// <summary>
        /// Parses the given value.
        /// </summary>
        public static Boolean TryParseInvariant(
            String text, out StopBits result
        )
        {
            // Expects '.' as the decimal separator regardless of the user's settings.
            return TryParse(text, CultureInfo.InvariantCulture, out result);
        }


        /// <summary>
        /// A read-only list of all standard stop bits.
        /// </summary>
        public static ReadOnlyCollection<StopBits> Collection
        {
            get
            {
                if (s_collection == null)
                {
                    List<StopBits> list = new List<StopBits>();
                    // The public const NumericValueFormatString is also returned here, but its
                    // type is string, so the type test excludes it.
                    foreach (FieldInfo field in typeof(StopBits).GetFields())
                    {
                        if (field.FieldType.Equals(typeof(StopBits))
                            && field.IsPublic)
                        {
                            list.Add((StopBits)field.GetValue(null));
                        }
                    }
                    s_collection = new ReadOnlyCollection<StopBits>(list);
                }
                return s_collection;
            }
        }


        #endregion


        #region Member data


        private System.IO.Ports.StopBits m_enumValue;
        private float m_floatValue;
        private string m_invariantString;


        /// <summary>
        /// Drives display, the invariant string and TryParse matching together. Adding decimals
        /// would stop inputs such as "1.04" from matching One.
        /// </summary>
        public const string NumericValueFormatString = "0.#";


        #endregion


        #region Private members


        private static ReadOnlyCollection<StopBits> s_collection;


        #endregion
    }
}
