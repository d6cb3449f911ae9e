#region Using Directives

using System;
using System.Collections.Generic;
using System.Collections.ObjectModel;
using System.Diagnostics.CodeAnalysis;
using System.Globalization;
using System.Reflection;

using Bribelio.Core.Resources;

using ResourceServices = Bribelio.Instrumentation.ResourceServices;

using Strings = Bribelio.Instrumentation.Strings;

#endregion

namespace Bribelio.Instrumentation.Modbus
{
    /// <summary>
    /// A structure defining a Modicon data table type.
    /// </summary>
    /// <remarks>
    /// This structure does not have the concept of an "unspecified" value. The (Clone(),) Equals,
    /// GetHashCode, and copy constructor functionality work "out of the box".
    /// </remarks>
    public struct ModbusDataTableType
    {
        //
        // Data table type definitions
        //

        /// <summary>
        /// Represents Modicon 0xxxx logical data
        /// </summary>
        public static readonly ModbusDataTableType Coils =
            new ModbusDataTableType(
                "Coils",
                ResourceServices.Strings.FetchResource("ModbusDataTableTypeCoils"),
                1, // minimum Modicon data address
                typeof(System.Boolean)
                );

        /// <summary>
        /// Represents Modicon 1xxxx logical data
        /// </summary>
        public static readonly ModbusDataTableType DiscreteInputs =
            new ModbusDataTableType(
                "DiscreteInputs",
                ResourceServices.Strings.FetchResource("ModbusDataTableTypeDiscreteInputs"),
                10001, // minimum Modicon data address
                typeof(System.Boolean)
                );

        /// <summary>
        /// Represents Modicon 3xxxx logical data
        /// </summary>
        public static readonly ModbusDataTableType InputRegisters =
            new ModbusDataTableType(
                "InputRegisters",
                ResourceServices.Strings.FetchResource("ModbusDataTableTypeInputRegisters"),
                30001, // minimum Modicon data address
                typeof(System.Int16)
                );

        /// <summary>
        /// Represents Modicon 4xxxx logical data
        /// </summary>
        public static readonly ModbusDataTableType HoldingRegisters =
            new ModbusDataTableType(
                "HoldingRegisters",
                ResourceServices.Strings.FetchResource("ModbusDataTableTypeHoldingRegisters"),
                40001, // minimum Modicon data address
                typeof(System.Int16)
                );


        //
        // Constructor
        //
        private ModbusDataTableType(
            string invariantName,
            Resource<string> nameResource,
            int minModiconDataAddress,
            System.Type valueType
        )
        {
            // An empty name is rejected with ArgumentNullException as well as a null one, so every
            // standard type has a non-empty invariant name.
            if (String.IsNullOrEmpty(invariantName))
                throw new ArgumentNullException("invariantName");
            if (nameResource == null)
                throw new ArgumentNullException("nameResource");
            if (valueType == null)
                throw new ArgumentNullException("valueType");

            m_invariantName = invariantName;
            m_nameResource = nameResource;
            m_minModiconDataAddress = minModiconDataAddress;
            m_valueType = valueType;
        }


        #region Accessors and methods


        /// <summary>
        /// Gets the text as it appears in the current locale.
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
        public string ToString(CultureInfo culture)
        {
            // A default(ModbusDataTableType) never runs the constructor, so its resource is null;
            // it returns an empty string instead of throwing.
            if (m_nameResource == null) return String.Empty;
            return m_nameResource.FetchValue(culture);
        }

        /// <summary>
        /// Returns the invariant text string.
        /// </summary>
        public string ToInvariantString()
        {
            // A default instance has a null invariant name and returns an empty string here.
            if (m_invariantName == null) return String.Empty;
            return m_invariantName;
        }

        /// <summary>
        /// Returns the minimum zero-based data address supported
        /// by this Modbus data tabe  type.
        /// </summary>
        [SuppressMessage("Microsoft.Performance", "CA1822:MarkMembersAsStatic")]
        public int MinZeroBasedAddress
        {
            // The zero-based range is the same for every table type, so this reads no instance
            // state.
            get { return 0; }
        }
        /// <summary>
        /// Returns the maximum zero-based data address supported
        /// by this Modbus data tabe  type.
        /// </summary>
        [SuppressMessage("Microsoft.Performance", "CA1822:MarkMembersAsStatic")]
        public int MaxZeroBasedAddress
        {
            get { return 65535; }
        }

        /// <summary>
        /// Returns the minimum Modicon data address supported by this
        /// Modbus data tabe  type.
        /// </summary>
        public int MinModiconAddress
        {
            get { return m_minModiconDataAddress; }
        }
        /// <summary>
        /// Returns the maximum Modicon data address supported by this
        /// Modbus data tabe  type.
        /// </summary>
        public int MaxModiconAddress
        {
            // 9999 addresses per table, fewer than the 65536 zero-based ones. For example, Coils
            // gives 1..9999 and HoldingRegisters gives 40001..49999.
            get { return m_minModiconDataAddress + 9998; }
        }

        /// <summary>
        /// Returns the minimum extended Modicon data address supported
        /// by this Modbus data tabe  type.
        /// </summary>
        public int MinExtendedModiconAddress
        {
            // Multiplies the table prefix by ten to add a digit. For example, Coils 1 -> 1,
            // DiscreteInputs 10001 -> 100001, InputRegisters 30001 -> 300001, HoldingRegisters
            // 40001 -> 400001.
            get { return ((m_minModiconDataAddress - 1) * 10) + 1; }
        }
        /// <summary>
        /// Returns the maximum extended Modicon data address supported
        /// by this Modbus data tabe  type.
        /// </summary>
        public int MaxExtendedModiconAddress
        {
            // Covers the full zero-based range. For example, HoldingRegisters gives 400001 + 65535
            // = 465536, and Coils gives 65536.
            get { return this.MinExtendedModiconAddress + this.MaxZeroBasedAddress; }
        }

        /// <summary>
        /// Returns the System.Type of the data associated with this Modbus
        /// data table type.
        /// </summary>
        public System.Type ValueType
        {
            get { return m_valueType; }
        }


        /// <summary>
        /// Returns a hash code for this object.
        /// </summary>
        public override Int32 GetHashCode()
        {
            // The minimum Modicon address is distinct for each standard type, so it works as both
            // the hash and the equality key.
            return m_minModiconDataAddress;
        }

        /// <summary>
        /// Returns true if both structures have equal values.
        /// </summary>
        public Boolean Equals(ModbusDataTableType value)
        {
            // Only the minimum address is compared; the name and value type are ignored. A default
            // instance has 0 and matches no standard type.
            return (this.m_minModiconDataAddress == value.m_minModiconDataAddress);
        }

        /// <summary>
        /// Returns true if this object equals the given object.
        /// </summary>
        public override Boolean Equals(object obj)
        {
            return obj != null && obj is ModbusDataTableType && Equals((ModbusDataTableType)obj);
        }


        /// <summary>
        /// Returns true when the structures have equal values.
        /// </summary>
        public static Boolean Equals(ModbusDataTableType value1, ModbusDataTableType value2)
        {
            return value1.Equals(value2);
        }

        /// <summary>
        /// Returns true when the structures have equal values.
        /// </summary>
        public static bool operator ==(ModbusDataTableType value1, ModbusDataTableType value2)
        {
            return value1.Equals(value2);
        }

        /// <summary>
        /// Returns false when the structures have equal values.
        /// </summary>
        public static bool operator !=(ModbusDataTableType value1, ModbusDataTableType value2)
        {
            return !value1.Equals(value2);
        }


        /// <summary>
        /// A read-only list of all standard object types.
        /// </summary>
        public static ReadOnlyCollection<ModbusDataTableType> StandardTypes
        {
            get
            {
                // Built on first use without locking. Concurrent first calls may each build a
                // list, but all lists hold the same values.
                if (s_collection == null)
                {
                    List<ModbusDataTableType> list = new List<ModbusDataTableType>();
                    // GetFields() returns public fields only, and the instance fields are private,
                    // so only the static readonly definitions qualify. Any new public static field
                    // of this type joins the list automatically. The order is whatever reflection
                    // returns.
                    foreach (FieldInfo field in typeof(ModbusDataTableType).GetFields())
                    {
                        if (field.FieldType.Equals(typeof(ModbusDataTableType))
                            && field.IsPublic)
                            list.Add((ModbusDataTableType)field.GetValue(null));
                    }
                    s_collection = new ReadOnlyCollection<ModbusDataTableType>(list);
                }
                return s_collection;
            }
        }


        #endregion


        #region Member data


        private string m_invariantName;
        private Resource<string> m_nameResource;
        private int m_minModiconDataAddress;
        private System.Type m_valueType;


        // no other member data (this is like an enumeration - just a list of name)

        #endregion


        #region Private members


        private static ReadOnlyCollection<ModbusDataTableType> s_collection;


        #endregion
    }
}
