namespace Bribelio.Instrumentation.Modbus {
    using System;
    using System.Collections.Generic;
    using System.Collections.ObjectModel;
    using System.Globalization;
    using System.Reflection;

    using Bribelio.Core.Resources;

    /// <summary>
    /// Represents known Modbus exception message codes and their standardized codes.
    /// </summary>
    public struct ModbusExceptionCode {
        /// <summary>
        /// Shared by every code that From cannot match to a standard one.
        /// </summary>
        private static readonly Resource<string> s_unknownNameResource = ResourceServices.Strings.FetchResource("ModbusExceptionNameUnknown");

        //
        // Conventional exception codes
        //

        /// <summary>
        /// No error.
        /// </summary>
        public static readonly ModbusExceptionCode None = new ModbusExceptionCode(
            0,
            ResourceServices.Strings.FetchResource("ModbusExceptionNameNone"),
            null);

        /// <summary>
        /// The function code is not an allowable action for a slave device. This may be because the function code is only applicable to newer
        /// devices and was not implemented in the unit selected. It could also indicate that the slave is in the wrong state to process a
        /// request of this type, for example if it is unconfigured and the master is asking for register values.
        /// </summary>
        public static readonly ModbusExceptionCode IllegalFunction = new ModbusExceptionCode(
            1,
            ResourceServices.Strings.FetchResource("ModbusExceptionNameIllegalFunction"),
            ResourceServices.Strings.FetchResource("ModbusExceptionDescriptionIllegalFunction"));

        /// <summary>
        /// The data address received in the query is not an allowable address for a slave device.
        /// </summary>
        public static readonly ModbusExceptionCode IllegalDataAddress = new ModbusExceptionCode(
            2,
            ResourceServices.Strings.FetchResource("ModbusExceptionNameIllegalDataAddress"),
            ResourceServices.Strings.FetchResource("ModbusExceptionDescriptionIllegalDataAddress"));

        /// <summary>
        /// A value contained in the query data field is not an allowable value for a slave device.
        /// </summary>
        public static readonly ModbusExceptionCode IllegalDataValue = new ModbusExceptionCode(
            3,
            ResourceServices.Strings.FetchResource("ModbusExceptionNameIllegalDataValue"),
            ResourceServices.Strings.FetchResource("ModbusExceptionDescriptionIllegalDataValue"));
        
        /// <summary>
        /// An unrecoverable error occurred while the slave attempting to perform the requested action.
        /// </summary>
        public static readonly ModbusExceptionCode SlaveDeviceFailure = new ModbusExceptionCode(
            4,
            ResourceServices.Strings.FetchResource("ModbusExceptionNameSlaveDeviceFailure"),
            ResourceServices.Strings.FetchResource("ModbusExceptionDescriptionSlaveDeviceFailure"));

        /// <summary>
        /// A slave has accepted a request and is processing it, but a long duration of time is required. This response is returned to
        /// prevent a timeout error from occurring in the master. The master should issue a Poll to determine when the completion.
        /// </summary>
        public static readonly ModbusExceptionCode Acknowledge = new ModbusExceptionCode(
            5,
            ResourceServices.Strings.FetchResource("ModbusExceptionNameAcknowledge"),
            ResourceServices.Strings.FetchResource("ModbusExceptionDescriptionAcknowledge"));

        /// <summary>
        /// A slave is engaged in processing a long–duration program command; the master should retransmission the message later when the
        /// slave is free.
        /// </summary>
        public static readonly ModbusExceptionCode SlaveDeviceBusy = new ModbusExceptionCode(
            6,
            ResourceServices.Strings.FetchResource("ModbusExceptionNameSlaveDeviceBusy"),
            ResourceServices.Strings.FetchResource("ModbusExceptionDescriptionSlaveDeviceBusy"));

        /// <summary>
        /// Memory parity error on the slave device.
        /// </summary>
        public static readonly ModbusExceptionCode MemoryParityError = new ModbusExceptionCode(
            8,
            ResourceServices.Strings.FetchResource("ModbusExceptionNameMemoryParityError"),
            ResourceServices.Strings.FetchResource("ModbusExceptionDescriptionMemoryParityError"));

        /// <summary>
        /// Gateway Path Unavailable.
        /// </summary>
        public static readonly ModbusExceptionCode GatewayPathUnavailable = new ModbusExceptionCode(
            10,
            ResourceServices.Strings.FetchResource("ModbusExceptionNameGatewayPathUnavailable"),
            ResourceServices.Strings.FetchResource("ModbusExceptionDescriptionGatewayPathUnavailable"));

        /// <summary>
        /// Gateway Target Device Failed to Respond.
        /// </summary>
        public static readonly ModbusExceptionCode GatewayTargetDeviceFailedToRespond = new ModbusExceptionCode(
            11,
            ResourceServices.Strings.FetchResource("ModbusExceptionNameGatewayTargetDeviceFailedToRespond"),
            ResourceServices.Strings.FetchResource("ModbusExceptionDescriptionGatewayTargetDeviceFailedToRespond"));
        
        private byte m_value;

        private Resource<string> m_nameResource;
        private Resource<string> m_descriptionResource;

        private static ReadOnlyCollection<ModbusExceptionCode> s_collection;

        private ModbusExceptionCode(byte exceptionValue, Resource<string> nameResource, Resource<string> descriptionResource) {
            // The name is required, while the description may be null. None and unknown codes are
            // created without a description.
            if (nameResource == null) {
                throw new ArgumentNullException("nameResource");
            }

            m_value = exceptionValue;
            m_nameResource = nameResource;
            m_descriptionResource = descriptionResource;
        }

        /// <summary>
        /// Gets the name of this exception code message.
        /// </summary>
        public string Name {
            // The name is localized with the current UI culture, so it can vary between threads
            // and should not be used as a key.
            get { return ToString(); }
        }

        /// <summary>
        /// Gets the description of this exception code message.
        /// </summary>
        public string Description {
            get {
                // None, unknown codes and default instances carry no description and yield an
                // empty string.
                if (m_descriptionResource == null) {
                    return string.Empty;
                }
                return m_descriptionResource.FetchLocalizedValue();
            }
        }
        
        /// <summary>
        /// Returns the formatted name string of the exception code.
        /// </summary>
        /// <returns>
        /// A formatted string representation.
        /// </returns>
        public override string ToString() {
            return ToString(CultureInfo.CurrentUICulture);
        }
        
        /// <summary>
        /// Returns the formatted string of the exception code.
        /// </summary>
        /// <param name="culture">The culture to use in formatting the string.</param>
        /// <returns>
        /// A formatted string representation.
        /// </returns>
        public string ToString(CultureInfo culture) {
            // Only default(ModbusExceptionCode) reaches this branch, since the constructor rejects
            // a null name. It falls back to None's name, which matches because its value is also
            // 0.
            if (m_nameResource == null) {
                return None.ToString(culture);
            }
            return m_nameResource.FetchValue(culture);
        }

        /// <summary>
        /// Returns the invariant hex value of the exception code.
        /// </summary>
        /// <returns>
        /// An invariant representation of the code value in hex.
        /// </returns>
        public string ToInvariantString() {
            // "X2" gives two upper-case hex digits with a leading zero, for example 11 becomes
            // "0B" and 4 becomes "04".
            return m_value.ToString("X2", CultureInfo.InvariantCulture);
        }
        
        /// <summary>
        /// Gets the culture-specific hex value of the exception code in hex.
        /// </summary>
        /// <returns>
        /// A culture-specific representation of the code value in hex.
        /// </returns>
        public string ToHexString() {
            // Same "X2" format as ToInvariantString, but formatted with the current UI culture.
            return m_value.ToString("X2", CultureInfo.CurrentUICulture);
        }

        /// <summary>
        /// Gets the binary value representation of the exception code.
        /// </summary>
        /// <value>
        /// The number used to identify this exception code.
        /// </value>
        /// <returns>
        /// The binary value of this exception that is sent to modbus devices.
        /// </returns>
        public byte NumericValue {
            get {
                return m_value;
            }
        }

        /// <summary>
        /// Gets the exception code as a byte.
        /// </summary>
        /// <returns>The exception code as a byte.</returns>
        public byte ToBinary() {
            return NumericValue;
        }

        /// <summary>
        /// Gets a value indicating whether this exception code is one of the standard codes.
        /// </summary>
        /// <value><c>true</c> if standard; otherwise, <c>false</c>.</value>
        public bool IsStandard {
            get {
                // Because equality is by value, any instance whose byte matches a standard code
                // counts as standard.
                return StandardCodes.Contains(this);
            }
        }

        /// <summary>
        /// Returns a hash code for this instance.
        /// </summary>
        /// <returns>
        /// A hash code for this instance, suitable for use in hashing algorithms and data structures like a hash table.
        /// </returns>
        public override int GetHashCode() {
            // Hashes only the value, which keeps it consistent with Equals.
            return m_value.GetHashCode();
        }

        /// <summary>
        /// Indicates whether the current object is equal to another object of the same type.
        /// </summary>
        /// <param name="value">The other object to compare against.</param>
        /// <returns>
        /// True if the current object is equal to the <c>value</c> parameter. Otherwise, false.
        /// </returns>
        public bool Equals(ModbusExceptionCode value) {
            // Only the numeric value is compared, so two instances with different name resources
            // but the same byte are equal.
            return m_value == value.m_value;
        }

        /// <summary>
        /// Determines whether the specified <see cref="System.Object"/> is equal to this instance. 
        /// </summary>
        /// <param name="obj">The object to compare with the current object.</param>
        /// <returns>
        /// True if specified object is equal to this instance; otherwise, false.
        /// </returns>
        public override bool Equals(object obj) {
            return ((obj != null) && (obj is ModbusExceptionCode) && Equals((ModbusExceptionCode)obj));
        }

        /// <summary>
        /// Determines whether the specified <see cref="Bribelio.Instrumentation.Modbus.ModbusExceptionCode"/> instances are the same.
        /// </summary>
        /// <param name="value1">The first <see cref="Bribelio.Instrumentation.Modbus.ModbusExceptionCode"/> to compare.</param>
        /// <param name="value2">The second <see cref="Bribelio.Instrumentation.Modbus.ModbusExceptionCode"/> to compare.</param>
        /// <returns><c>true</c> if value1.Equals(value2) returns <c>true</c>; otherwise, <c>false</c>.</returns>
        public static bool Equals(ModbusExceptionCode value1, ModbusExceptionCode value2) {
            return value1.Equals(value2);
        }

        /// <summary>
        /// Tests whether two <see cref="Bribelio.Instrumentation.Modbus.ModbusExceptionCode"/> instances are equal.
        /// </summary>
        /// <param name="value1">The <see cref="Bribelio.Instrumentation.Modbus.ModbusExceptionCode"/> that is to the left side.</param>
        /// <param name="value2">The <see cref="Bribelio.Instrumentation.Modbus.ModbusExceptionCode"/> that is to the right side.</param>
        /// <returns>True if left is equal to right; otherwise, false.</returns>
        public static bool operator ==(ModbusExceptionCode value1, ModbusExceptionCode value2) {
            return value1.Equals(value2);
        }

        /// <summary>
        /// Tests whether two <see cref="Bribelio.Instrumentation.Modbus.ModbusExceptionCode"/> instances are different.
        /// </summary>
        /// <param name="value1">The <see cref="Bribelio.Instrumentation.Modbus.ModbusExceptionCode"/> that is to the left side.</param>
        /// <param name="value2">The <see cref="Bribelio.Instrumentation.Modbus.ModbusExceptionCode"/> that is to the right side.</param>
        /// <returns>True if left is different from right; otherwise, false.</returns>
        public static bool operator !=(ModbusExceptionCode value1, ModbusExceptionCode value2) {
            return !value1.Equals(value2);
        }

        /// <summary>
        /// Converts a numeric value to the modbus exception it represents.
        /// </summary>
        /// <param name="numericValue">The value to convert.</param>
        /// <returns>The correlating Modbus operation.</returns>
        public static ModbusExceptionCode From(byte numericValue) {
            // Checked first because StandardCodes leaves None out, so the loop below would never
            // match 0.
            if (numericValue == 0) {
                return ModbusExceptionCode.None;
            }

            // A linear scan, which is enough for the small number of standard codes.
            foreach (ModbusExceptionCode exCode in ModbusExceptionCode.StandardCodes) {
                if (exCode.NumericValue == numericValue) {
                    return exCode;
                }
            }
            // Any value not in StandardCodes becomes a new instance that shares the unknown name
            // and has no description. With the codes above this covers 7, 9 and everything from 12
            // to 255. IsStandard is false for these instances.
            return new ModbusExceptionCode(numericValue, s_unknownNameResource, null);
        }

        /// <summary>
        /// Gets the standard codes.
        /// </summary>
        /// <value>The standard codes.</value>
        public static ReadOnlyCollection<ModbusExceptionCode> StandardCodes {
            get {
                // The list is built once on first access and then reused for every later call.
                if (s_collection == null) {
                    List<ModbusExceptionCode> list = new List<ModbusExceptionCode>();
                    foreach (FieldInfo info in typeof(ModbusExceptionCode).GetFields()) {
                        // Any public field of this struct's type is picked up here, so adding a
                        // new public static code adds it to StandardCodes and to From's lookup
                        // with no other change. The order of the list follows whatever order
                        // GetFields returns.
                        if (info.FieldType.Equals(typeof(ModbusExceptionCode)) && (info.IsPublic && !info.Name.Equals("None"))) {
                            // The fields read here are static, so no instance is passed to
                            // GetValue.
                            ModbusExceptionCode value = (ModbusExceptionCode)info.GetValue(null);
                            // Besides the name check, any field whose value is 0 is left out,
                            // because equality compares only the numeric value and such a field
                            // would equal None.
                            if (!value.Equals(ModbusExceptionCode.None)) {
                                list.Add(value);
                            }
                        }
                    }
                    // A read-only wrapper, so callers cannot add or remove entries in the cached
                    // list.
                    s_collection = new ReadOnlyCollection<ModbusExceptionCode>(list);
                }
                return s_collection;
            }
        }
    }
}
