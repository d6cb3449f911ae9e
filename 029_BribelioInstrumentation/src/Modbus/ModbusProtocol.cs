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
    /// A structure defining Modbus protocol types.
    /// </summary>
    /// <remarks>
    /// This structure does not have the concept of an "unspecified" value. The (Clone(),) Equals,
    /// GetHashCode, and copy constructor functionality work "out of the box".
    /// </remarks>
    public struct ModbusProtocol
    {
        //
        // Object types
        //

        /// <summary>
        /// ASCII protocol.
        /// </summary>
        public static readonly ModbusProtocol Ascii =
            new ModbusProtocol("ASCII", ResourceServices.Strings.FetchResource("ModbusProtocolAscii"));

        /// <summary>
        /// RTU protocol.
        /// </summary>
        public static readonly ModbusProtocol Rtu =
            new ModbusProtocol("RTU", ResourceServices.Strings.FetchResource("ModbusProtocolRtu"));

        /// <summary>
        /// TCP protocol.
        /// </summary>
        public static readonly ModbusProtocol Tcp =
            new ModbusProtocol("TCP", ResourceServices.Strings.FetchResource("ModbusProtocolTcp"));


        //
        // Constructor
        //
        private ModbusProtocol(
            string invariantName,
            Resource<string> nameResource
        )
        {
            // An empty name is rejected with ArgumentNullException as well as a null one.
            if (String.IsNullOrEmpty(invariantName))
                throw new ArgumentNullException("invariantName");
            if (nameResource == null)
                throw new ArgumentNullException("nameResource");

            m_invariantName = invariantName;
            m_nameResource = nameResource;
        }


        #region Accessors and methods


        /// <summary>
        /// Name of this type.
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
            // A default(ModbusProtocol) has a null resource and returns an empty string.
            if (m_nameResource == null) return String.Empty;
            return m_nameResource.FetchValue(culture);
        }

        /// <summary>
        /// Returns the invariant text string.
        /// </summary>
        public string ToInvariantString()
        {
            // Returns empty for a default instance.
            if (m_invariantName == null) return String.Empty;
            return m_invariantName;
        }


        /// <summary>
        /// Returns a hash code for this object.
        /// </summary>
        public override Int32 GetHashCode()
        {
            // The hash comes from the resource object, while Equals compares invariant names. The
            // two agree here because each of the three instances pairs one name with one resource,
            // and struct copies share that reference.
            if (m_nameResource == null) return 0;
            return m_nameResource.GetHashCode();
        }

        /// <summary>
        /// Returns true if this object equals the given value.
        /// </summary>
        public Boolean Equals(ModbusProtocol value)
        {
            // Ordinal and case-insensitive, so "tcp" would equal "TCP". Two default instances have
            // null names and compare equal; a default instance equals none of the standard
            // protocols.
            return (string.Equals(this.m_invariantName, value.m_invariantName,
                StringComparison.OrdinalIgnoreCase));
        }

        /// <summary>
        /// Returns true if this object equals the given value.
        /// </summary>
        public override Boolean Equals(object obj)
        {
            return obj != null && obj is ModbusProtocol && Equals((ModbusProtocol)obj);
        }


        /// <summary>
        /// Returns true when the structures have equal values.
        /// </summary>
        public static Boolean Equals(ModbusProtocol value1, ModbusProtocol value2)
        {
            return value1.Equals(value2);
        }

        /// <summary>
        /// Returns true when the structures have equal values.
        /// </summary>
        public static bool operator ==(ModbusProtocol value1, ModbusProtocol value2)
        {
            return value1.Equals(value2);
        }

        /// <summary>
        /// Returns false when the structures have equal values.
        /// </summary>
        public static bool operator !=(ModbusProtocol value1, ModbusProtocol value2)
        {
            return !value1.Equals(value2);
        }


        /// <summary>
        /// A read-only list of all standard object types.
        /// </summary>
        public static ReadOnlyCollection<ModbusProtocol> StandardTypes
        {
            get
            {
                if (s_collection == null)
                {
                    List<ModbusProtocol> list = new List<ModbusProtocol>();
                    // Only the public static readonly protocol fields have this type, so adding
                    // one adds it to StandardTypes. The list order is the order reflection
                    // returns.
                    foreach (FieldInfo field in typeof(ModbusProtocol).GetFields())
                    {
                        if (field.FieldType.Equals(typeof(ModbusProtocol))
                            && field.IsPublic)
                            list.Add((ModbusProtocol)field.GetValue(null));
                    }
                    s_collection = new ReadOnlyCollection<ModbusProtocol>(list);
                }
                return s_collection;
            }
        }


        #endregion


        #region Member data


        private string m_invariantName;
        private Resource<string> m_nameResource;


        // no other member data (this is like an enumeration - just a list of name)

        #endregion


        #region Private members


        private static ReadOnlyCollection<ModbusProtocol> s_collection;


        #endregion
    }
}
