using System;
using System.Collections.Generic;
using System.Collections.ObjectModel;
using System.Globalization;
using Bribelio.Core;
using Bribelio.Core.Resources;
using IOPorts = System.IO.Ports;

namespace Bribelio.Instrumentation
{
    /// <summary>
    /// Defines the protocol used for error checking.
    /// </summary>
    /// <remarks>
    /// <para>
    /// This structure wraps the <see cref="System.IO.Ports.Parity"/> enumeration,
    /// and is provided for compatibility with environments where the Microsoft
    /// enumeration is not available.
    /// </para>
    /// </remarks>
    public struct Parity
    {
        /// <summary>No parity check.</summary>
        /// <remarks>
        /// <para>
        /// Specifies the <see cref="System.IO.Ports.Parity.None"/>
        /// enumeration value.
        /// </para>
        /// </remarks>
        public static readonly Parity None = new Parity(IOPorts.Parity.None, ResourceServices.Strings.FetchResource("ParityNone"));

        /// <summary>Sets the parity bit so that the count of bits set is an even number.</summary>
        /// <remarks>
        /// <para>
        /// Specifies the <see cref="System.IO.Ports.Parity.Even"/>
        /// enumeration value.
        /// </para>
        /// </remarks>
        public static readonly Parity Even = new Parity(IOPorts.Parity.Even, ResourceServices.Strings.FetchResource("ParityEven"));

        /// <summary>Sets the parity bit so that the count of bits set is an odd number.</summary>
        /// <remarks>
        /// <para>
        /// Specifies the <see cref="System.IO.Ports.Parity.Odd"/>
        /// enumeration value.
        /// </para>
        /// </remarks>
        public static readonly Parity Odd = new Parity(IOPorts.Parity.Odd, ResourceServices.Strings.FetchResource("ParityOdd"));

        /// <summary>Leaves the parity bit set to 1.</summary>
        /// <remarks>
        /// <para>
        /// Specifies the <see cref="System.IO.Ports.Parity.Mark"/>
        /// enumeration value.
        /// </para>
        /// </remarks>
        public static readonly Parity Mark = new Parity(IOPorts.Parity.Mark, ResourceServices.Strings.FetchResource("ParityMark"));

        /// <summary>Leaves the parity bit set to 0.</summary>
        /// <remarks>
        /// <para>
        /// Specifies the <see cref="System.IO.Ports.Parity.Space"/>
        /// enumeration value.
        /// </para>
        /// </remarks>
        public static readonly Parity Space = new Parity(IOPorts.Parity.Space, ResourceServices.Strings.FetchResource("ParitySpace"));

        /// <summary>
        /// Equality and hashing use only this value, never the name resource.
        /// </summary>
        private IOPorts.Parity m_enumValue;

        /// <summary>
        /// Only default(Parity) can hold null here, because the constructor rejects null.
        /// </summary>
        private Resource<String> m_nameResource;
        /// <summary>
        /// Built on first access to Collection. Concurrent first calls may each build a list, but
        /// every list holds the same five values in the same order.
        /// </summary>
        private static ReadOnlyCollection<Parity> s_collection;

        /// <summary>
        /// Private, so the five static fields and default(Parity) are the only instances.
        /// </summary>
        private Parity(IOPorts.Parity enumValue, Resource<String> nameResource)
        {
            if (nameResource == null) { throw new ArgumentNullException("nameResource"); }
            m_enumValue = enumValue;
            m_nameResource = nameResource;
        }

        public IOPorts.Parity ToEnumeratedValue()
        {
            return m_enumValue;
        }

        public String ToInvariantString()
        {
            // Culture-independent member name, for example "Even" for Parity.Even.
            // TryParseInvariant matches against this text.
            return Enum.GetName(m_enumValue.GetType(), m_enumValue);
        }

        /// <summary>Returns the localized name of the parity value for the current UI culture.</summary>
        /// <returns>The localized name.</returns>
        public override String ToString()
        {
            return ToString(CultureInfo.CurrentUICulture);
        }

        /// <summary>Returns the localized name of the parity value.</summary>
        /// <param name="culture">The culture to use.</param>
        /// <returns>The localized name; or an empty string if no name is available.</returns>
        public String ToString(CultureInfo culture)
        {
            // Only reached for default(Parity). Its enum value is IOPorts.Parity.None, so it
            // compares equal to Parity.None but has no localized name.
            if (m_nameResource == null) { return String.Empty; }
            return m_nameResource.FetchValue(culture);
        }

        public override Int32 GetHashCode()
        {
            // Uses the enum's numeric value so that instances that are equal also hash equally.
            return (Int32) m_enumValue;
        }

        /// <summary>Returns a value indicating whether the items are equivalent.</summary>
        /// <param name="value">The object to compare to.</param>
        /// <returns>True if the objects are equivalent; False otherwise.</returns>
        public Boolean Equals(Parity value)
        {
            // Two instances with the same enum value are equal even if their name resources
            // differ.
            return Equals(value.m_enumValue);
        }

        /// <summary>Returns a value indicating whether the items are equivalent.</summary>
        /// <param name="value">The object to compare to.</param>
        /// <returns>True if the objects are equivalent; False otherwise.</returns>
        public Boolean Equals(IOPorts.Parity value)
        {
            return m_enumValue == value;
        }

        /// <summary>Returns a value indicating whether the items are equivalent.</summary>
        /// <param name="obj">The object to compare to.</param>
        /// <returns>True if the objects are equivalent; False otherwise.</returns>
        public override Boolean Equals(Object obj)
        {
            if (obj != null) {
                if (obj is Parity) { return Equals((Parity) obj); }
                // A boxed IOPorts.Parity also compares equal to the Parity that wraps the same
                // value.
                if (obj is IOPorts.Parity) { return Equals((IOPorts.Parity) obj); }
            }
            return false;
        }

        /// <summary>Returns a value indicating whether the items are equivalent.</summary>
        /// <param name="value1">The first item.</param>
        /// <param name="value2">The second item.</param>
        /// <returns>True if the objects are equivalent; False otherwise.</returns>
        public static Boolean Equals(Parity value1, Parity value2)
        {
            return value1.Equals(value2);
        }

        /// <summary>Returns a value indicating whether the items are equivalent.</summary>
        /// <param name="value1">The first item.</param>
        /// <param name="value2">The second item.</param>
        /// <returns>True if the objects are equivalent; False otherwise.</returns>
        public static Boolean operator ==(Parity value1, Parity value2)
        {
            return value1.Equals(value2);
        }

        /// <summary>Returns a value indicating whether the items are not equivalent.</summary>
        /// <param name="value1">The first item.</param>
        /// <param name="value2">The second item.</param>
        /// <returns>False if the objects are equivalent; True otherwise.</returns>
        public static Boolean operator !=(Parity value1, Parity value2)
        {
            return !(value1.Equals(value2));
        }

        /// <summary>
        /// Gets a read-only collection of parity instances.
        /// </summary>
        public static IEnumerable<Parity> Collection
        {
            get
            {
                // The list order is the order Collection, TryParseInvariant and From search in.
                if (s_collection == null)
                {
                    List<Parity> list = new List<Parity>();
                    list.Add(None);
                    list.Add(Even);
                    list.Add(Odd);
                    list.Add(Mark);
                    list.Add(Space);
                    s_collection = new ReadOnlyCollection<Parity>(list);
                }
                return s_collection;
            }
        }

        /// <summary>
        /// Returns a value indicating whether the text represents a valid parity value.
        /// </summary>
        /// <param name="text">The text to test.</param>
        /// <param name="result">The parity instance corresponding to the text; or <see cref="Parity.None"/>.</param>
        /// <returns>True if the text represents a valid parity value; false otherwise.</returns>
        public static Boolean TryParseInvariant(String text, out Parity result)
        {
            // Null or empty text never matches and falls through to the failure result.
            if (text != null && text.Length > 0)
            {
                foreach (Parity parity in Collection)
                {
                    // String.Equals is ordinal and case-sensitive, so "even" or " Even" does not
                    // match.
                    if (parity.ToInvariantString().Equals(text))
                    {
                        result = parity;
                        return true;
                    }
                }
            }

            // None is also a valid parse result, so callers must check the return value, not the
            // out value.
            result = Parity.None;
            return false;
        }

        /// <summary>
        /// Returns the parity instance associated with the specified enumeration value.
        /// </summary>
        /// <param name="value">The <see cref="IOPorts.Parity"/> enumeration value.</param>
        /// <returns>The corresponding parity instance.</returns>
        public static Parity From(IOPorts.Parity value)
        {
            // Only the five defined values succeed. Any other enum value, such as one cast from an
            // integer, reaches the throw.
            foreach (Parity parity in Collection)
            {
                if (parity.Equals(value)) { return parity; }
            }
            // Enum.GetName returns null for an undefined value, and the concatenation then shows
            // it as ''.
            String message = "Enum value '" + Enum.GetName(value.GetType(), value) + "' is not supported by Parity structure.";
            throw new NotSupportedException(message);
        }
    }
}
