using System;
using System.Collections.Generic;
using System.Collections.ObjectModel;
using System.Globalization;

using Bribelio.Core.Resources;

namespace Bribelio.Instrumentation.Modbus
{
    /// <summary>
    /// Represents how the data address is written.
    /// </summary>
    public struct ModbusDataAddressFormat
    {
        #region Fields

        /// <summary>
        /// Protocol address starts at 0.
        /// </summary>
        public readonly static ModbusDataAddressFormat ZeroBased = new ModbusDataAddressFormat(
            "ZeroBased", ResourceServices.Strings.FetchResource("ModbusDataAddressFormatZeroBased")
        );

        /// <summary>
        /// Protocol addresses separate 4 data types.
        /// </summary> 
        public readonly static ModbusDataAddressFormat Modicon = new ModbusDataAddressFormat(
            "Modicon", ResourceServices.Strings.FetchResource("ModbusDataAddressFormatModicon")
        );

        /// <summary>
        /// Protocol address starts at 0 and vendor supports data address Most Significant Byte.
        /// </summary>
        public readonly static ModbusDataAddressFormat ExtendedModicon = new ModbusDataAddressFormat(
            "ExtendedModicon", ResourceServices.Strings.FetchResource("ModbusDataAddressFormatExendedModicon")
        );

        private static ReadOnlyCollection<ModbusDataAddressFormat> s_collection;

        private string m_invariantName;
        private Resource<string> m_nameResource;

        #endregion

        #region Constructors

        /// <summary>
        /// Private, so the three static fields are the only fully built values.
        /// default(ModbusDataAddressFormat) bypasses this constructor and leaves both fields null,
        /// which is why the methods below check for null.
        /// </summary>
        private ModbusDataAddressFormat(string invariantName, Resource<string> nameResource)
        {
            // An empty name is rejected too, with the same exception type. A throw here during the
            // static field initializers surfaces as TypeInitializationException on first use of
            // the type.
            if (string.IsNullOrEmpty(invariantName))
            {
                throw new ArgumentNullException("invariantName");
            }

            if (nameResource == null)
            {
                throw new ArgumentNullException("nameResource");
            }

            m_invariantName = invariantName;
            m_nameResource = nameResource;
        }

        #endregion

        #region Properties

        /// <summary>
        /// Gets a user presentable value.
        /// </summary>
        public string Name
        {
            get { return ToString(); }
        }

        #endregion

        #region Methods

        /// <summary>
        /// Returns user presentable value with default culture.
        /// </summary>
        /// <returns>User presentable value with current culture.</returns>
        public override string ToString()
        {
            // Uses the UI culture, which selects the display language, not CurrentCulture.
            return ToString(CultureInfo.CurrentUICulture);
        }

        /// <summary>
        /// Returns user presentable value for the specified culture.
        /// </summary>
        /// <param name="culture">Culture of presented value.</param>
        /// <returns>User presentable value.</returns>
        public string ToString(CultureInfo culture)
        {
            // Only a default instance reaches this, and its display name is empty.
            if (m_nameResource == null)
            {
                return string.Empty;
            }

            return m_nameResource.FetchValue(culture);
        }

        /// <summary>
        /// Returns value with invariant culture.
        /// </summary>
        /// <returns>Value other than user presentable.</returns>
        public string ToInvariantString()
        {
            // A default instance reports an empty invariant name. So all default instances equal
            // each other, and none of them equals the three named values.
            if (m_invariantName == null)
            {
                return string.Empty;
            }
            else
            {
                return m_invariantName;
            }
        }

        /// <summary>
        /// Provides a hash code.
        /// </summary>
        /// <returns>Hash code.</returns>
        public override int GetHashCode()
        {
            // The hash comes from the invariant name alone, matching Equals. The localized name
            // never affects equality or hashing.
            return ToInvariantString().GetHashCode();
        }

        /// <summary>
        /// Determines equivalence with another instance.
        /// </summary>
        /// <param name="value">An instance to compare.</param>
        /// <returns>True if instance is equal to another.</returns>
        public bool Equals(ModbusDataAddressFormat value)
        {
            // Ordinal, case-sensitive comparison of invariant names. For example, "Modicon" equals
            // "Modicon" but not "modicon".
            return ToInvariantString().Equals(value.ToInvariantString());
        }

        /// <summary>
        /// Determines equivalence with another object.
        /// </summary>
        /// <param name="obj">An object to compare.</param>
        /// <returns>True if other object is equal to instance.</returns>
        public override bool Equals(object obj)
        {
            return (obj != null) && (obj is ModbusDataAddressFormat) && Equals((ModbusDataAddressFormat)obj);
        }

        /// <summary>
        /// Determines equivalence of two instances.
        /// </summary>
        /// <param name="value1">First instance to compare.</param>
        /// <param name="value2">Second instance to compare.</param>
        /// <returns>True if instances are equal.</returns>
        public static bool Equals(ModbusDataAddressFormat value1, ModbusDataAddressFormat value2)
        {
            return value1.Equals(value2);
        }

        /// <summary>
        /// Determines equivalence of two instances.
        /// </summary>
        /// <param name="value1">First instance to compare.</param>
        /// <param name="value2">Second instance to compare.</param>
        /// <returns>True if instances are equal.</returns>
        public static bool operator ==(ModbusDataAddressFormat value1, ModbusDataAddressFormat value2)
        {
            return value1.Equals(value2);
        }

        /// <summary>
        /// Determines non-equivalence of two instances.
        /// </summary>
        /// <param name="value1">First instance to compare.</param>
        /// <param name="value2">Second instance to compare.</param>
        /// <returns>True if instances are not equal.</returns>
        public static bool operator !=(ModbusDataAddressFormat value1, ModbusDataAddressFormat value2)
        {
            return !value1.Equals(value2);
        }

        /// <summary>
        /// Parses a string and returns true if value is parsed, otherwise false.
        /// </summary>
        /// <param name="text">An invariant string to parse.</param>
        /// <param name="result">Enumeration resulting from a successful parsing.</param>
        /// <returns>True if successfully parsed other false.</returns>
        public static bool TryParseInvariant(string text, out ModbusDataAddressFormat result)
        {
            // Null or empty text returns false without scanning. Matching uses the ordinal
            // comparison, so case must match exactly.
            if (!string.IsNullOrEmpty(text))
            {
                foreach (ModbusDataAddressFormat value in ModbusDataAddressFormat.Collection)
                {
                    if (value.ToInvariantString().Equals(text))
                    {
                        result = value;
                        return true;
                    }
                }
            }

            // On failure the out value is the default instance with empty names, not ZeroBased.
            result = new ModbusDataAddressFormat();
            return false;
        }

        #endregion

        #region Properties

        /// <summary>
        /// Gets a read-only collection of possible values.
        /// </summary>
        public static ReadOnlyCollection<ModbusDataAddressFormat> Collection
        {
            get
            {
                // The order added here is the order callers see and the order TryParseInvariant
                // scans. The invariant names are distinct, so the order never changes which value
                // a parse returns.
                if (s_collection == null)
                {
                    List<ModbusDataAddressFormat> list = new List<ModbusDataAddressFormat>();

                    // Create the collection in preferred order
                    list.Add(ModbusDataAddressFormat.ZeroBased);
                    list.Add(ModbusDataAddressFormat.Modicon);
                    list.Add(ModbusDataAddressFormat.ExtendedModicon);

                    s_collection = new ReadOnlyCollection<ModbusDataAddressFormat>(list);
                }

                return s_collection;
            }
        }

        #endregion
    }
}
