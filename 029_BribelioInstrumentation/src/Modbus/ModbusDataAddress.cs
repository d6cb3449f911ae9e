#define CODE_ANALYSIS

using System.Diagnostics.CodeAnalysis;
using System.Globalization;

namespace Bribelio.Instrumentation.Modbus {
    /// <summary>
    /// There are four different data tables and the MODICON-style addressing scheme is somewhat
    /// awkward to work with.  This struct is a more convenient representation of a MODBUS data address
    /// that simultaneously specifies the data table and zero-based offset within that table.
    /// </summary>
    public struct ModbusDataAddress {
        private int m_zeroBasedAddress;
        private ModbusDataTableType m_tableType;

        /// <summary>
        /// Creates a ModbusDataAddress with the specified table type and zero based address.
        /// </summary>
        /// <param name="tableType">The table type</param>
        /// <param name="zeroBasedAddress">The 0-based address of the data.  For a MODBUS RTU slave,
        /// this is passed as part of the request and the slave is responsible for converting from
        /// the 0-based address offset to the MODICON-style data address.</param>
        public ModbusDataAddress(ModbusDataTableType tableType, int zeroBasedAddress) {
            // Both bounds are inclusive and come from the table type, so every instance built here
            // holds an offset valid for its table.
            if (zeroBasedAddress < tableType.MinZeroBasedAddress || zeroBasedAddress > tableType.MaxZeroBasedAddress) {
                throw new System.ArgumentOutOfRangeException("zeroBasedAddress");
            }
            m_tableType = tableType;
            m_zeroBasedAddress = zeroBasedAddress;
        }

        /// <summary>
        /// Gets the MODBUS Data Table Type.  Values returned are the 'standard' types as accessed
        /// via <see cref="ModbusDataTableType.CoilStatus"/> and so forth.
        /// </summary>
        public ModbusDataTableType Table {
            get {
                return m_tableType;
            }
        }

        /// <summary>
        /// Gets the zero based address.
        /// </summary>
        public int ZeroBasedAddress {
            get {
                return m_zeroBasedAddress;
            }
        }

        /// <summary>
        /// Returns the address as a Modicon 16 bit address (values 1 through 9999).
        /// </summary>
        /// <returns>The Modicon 16-bit data address</returns>
        public int ToModiconAddress() {
            // A zero-based offset that is valid for the table can still lie past the 16-bit
            // Modicon range. In that case the sum exceeds MaxModiconAddress, and an
            // OverflowException is thrown instead of returning that sum.
            var modiconAddress = m_tableType.MinModiconAddress + m_zeroBasedAddress;
            if (modiconAddress > m_tableType.MaxModiconAddress) {
                var culture = CultureInfo.InvariantCulture;
                // Invariant formatting keeps the digits in this message independent of the thread
                // culture.
                var message = "Cannot convert zero based modbus data address " + m_zeroBasedAddress.ToString(culture) + " to a Modicon data address because it would exceed limit " + m_tableType.MaxModiconAddress.ToString(culture) + ".";
                throw new System.OverflowException(message);
            }
            return modiconAddress;
        }

        /// <summary>
        /// Returns the address as a Modicon extended address.
        /// </summary>
        /// <returns>The Modicon extended data address</returns>
        public int ToExtendedModiconAddress() {
            // No check is done here. The result stays in range only because every constructed
            // instance keeps its offset within MinZeroBasedAddress..MaxZeroBasedAddress.
            return m_tableType.MinExtendedModiconAddress + m_zeroBasedAddress;
        }

        /// <summary>
        /// Returns the extended modicon representation of the address.
        /// </summary>
        /// <returns>The extended modicon representation of the address</returns>
        public override string ToString() {
            // The result depends on the current UI culture. Text that TryParseInvariant must read
            // back should come from ToInvariantString.
            return ToString(CultureInfo.CurrentUICulture);
        }

        /// <summary>
        /// Returns the extended modicon representation of the address.
        /// </summary>
        /// <param name="culture">The culture that determines the format of the resulting string.</param>
        /// <returns>The extended modicon representation of the address</returns>
        [SuppressMessage("Microsoft.Design","CA1011:ConsiderPassingBaseTypesAsParameters")]
        public string ToString(CultureInfo culture) {
            return ToExtendedModiconAddress().ToString(culture);
        }

        /// <summary>
        /// Returns the extended modicon representation of the address.
        /// </summary>
        /// <returns>The extended modicon representation of the address</returns>
        public string ToInvariantString() {
            // Pairs with TryParseInvariant, which parses the same extended number with the
            // invariant culture.
            var culture = CultureInfo.InvariantCulture;
            return ToExtendedModiconAddress().ToString(culture);
        }

        /// <summary>
        /// Returns a hashcode for the address.
        /// </summary>
        /// <returns>The hashcode</returns>
        public override int GetHashCode() {
            // Equal addresses share a table and an offset, so they always give the same extended
            // address and the same hash, which keeps this consistent with Equals.
            return ToExtendedModiconAddress();
        }

        /// <summary>
        /// Returns true if the address represents the same location as the given object (including datatype).
        /// </summary>
        /// <param name="value">The object to test equality with</param>
        /// <returns>True if the address represents the same location as the given object</returns>
        public bool Equals(ModbusDataAddress value) {
            // Both table and offset must match, so the same offset in two different tables is
            // never equal.
            return m_tableType.Equals(value.m_tableType) && m_zeroBasedAddress == value.m_zeroBasedAddress;
        }

        /// <summary>
        /// Returns true if the address represents the same location as the given object (including datatype).
        /// </summary>
        /// <param name="obj">The object to test equality with</param>
        /// <returns>True if the address represents the same location as the given object</returns>
        public override bool Equals(object obj) {
            // The type test comes before the unboxing cast, so an object of another type returns
            // false instead of throwing InvalidCastException.
            return obj != null && (obj is ModbusDataAddress) && Equals((ModbusDataAddress) obj);
        }

        /// <summary>
        /// Returns true if the given ModbusDataAddresses represent the same location and refer to the same
        /// modbus data table.
        /// </summary>
        /// <param name="value1">The first address</param>
        /// <param name="value2">The second address</param>
        /// <returns>True if the given addresses are the same</returns>
        public static bool Equals(ModbusDataAddress value1, ModbusDataAddress value2) {
            return value1.Equals(value2);
        }

        /// <summary>
        /// Returns true if the given ModbusDataAddresses represent the same location and refer to the same
        /// modbus data table.
        /// </summary>
        /// <param name="value1">The first address</param>
        /// <param name="value2">The second address</param>
        /// <returns>True if the given addresses are the same</returns>
        public static bool operator ==(ModbusDataAddress value1, ModbusDataAddress value2) {
            return value1.Equals(value2);
        }

        /// <summary>
        /// Returns true if the given ModbusDataAddresses do not represent the same location and/or do not refer to the same
        /// modbus data table.
        /// </summary>
        /// <param name="value1">The first address</param>
        /// <param name="value2">The second address</param>
        /// <returns>True if the given addresses are not the same</returns>
        public static bool operator !=(ModbusDataAddress value1, ModbusDataAddress value2) {
            return !value1.Equals(value2);
        }

        /// <summary>
        /// Add an integer to the zero based offset, retaining the same table type.
        /// </summary>
        /// <param name="value">The amount to add</param>
        /// <returns>A new modbus data address with a zero based address of this.ZeroBasedAddress + value
        /// and the same table type as this.Table</returns>
        public ModbusDataAddress Add(int value) {
            var newAddress = m_zeroBasedAddress + value;
            // Checking here turns an out-of-table result into an OverflowException whose message
            // names the crossed bound, instead of the constructor's ArgumentOutOfRangeException.
            if (newAddress < m_tableType.MinZeroBasedAddress || newAddress > m_tableType.MaxZeroBasedAddress) {
                var culture = CultureInfo.InvariantCulture;
                var message = "Adding " + value.ToString(culture) + " to modbus data address " + m_zeroBasedAddress.ToString(culture) + " exceeds limit ";
                // Only one bound can be crossed, so the message reports the minimum when the
                // result is too low and the maximum otherwise.
                if (newAddress < m_tableType.MinZeroBasedAddress) {
                    message += m_tableType.MinZeroBasedAddress.ToString(culture);
                } else {
                    message += m_tableType.MaxZeroBasedAddress.ToString(culture);
                }
                message += ".";
                throw new System.OverflowException(message);
            }
            // The constructor repeats the same inclusive check, so it never throws here.
            return new ModbusDataAddress(m_tableType, newAddress);
        }

        /// <summary>
        /// Subtract an integer from the zero based offset, retaining the same table type.  Same as calling Add(-value).
        /// </summary>
        /// <param name="value">The amount to subtract</param>
        /// <returns>A new modbus data address with a zero based address of this.ZeroBasedAddress - value
        /// and the same table type as this.Table</returns>
        public ModbusDataAddress Subtract(int value) {
            // Both directions go through Add, so subtraction shares its range checks and messages.
            return Add(-value);
        }

        /// <summary>
        /// Add an integer to the zero based offset, retaining the same table type.
        /// </summary>
        /// <param name="address">The address to add to</param>
        /// <param name="value">The value to add</param>
        /// <returns>A new modbus data address with a zero based address of this.ZeroBasedAddress + value
        /// and the same table type as address.Table</returns>
        public static ModbusDataAddress operator +(ModbusDataAddress address, int value) {
            return address.Add(value);
        }

        /// <summary>
        /// Add an integer to the zero based offset, retaining the same table type.
        /// </summary>
        /// <param name="address">The address to add to</param>
        /// <param name="value">The value to add</param>
        /// <returns>A new modbus data address with a zero based address of this.ZeroBasedAddress + value
        /// and the same table type as address.Table</returns>
        public static ModbusDataAddress operator +(int value, ModbusDataAddress address) {
            return address.Add(value);
        }

        /// <summary>
        /// Add one to the zero based offset, retaining the same table type.
        /// </summary>
        /// <param name="address">The address to increment</param>
        /// <returns>A new modbus data address with a zero based address of this.ZeroBasedAddress + 1
        /// and the same table type as address.Table</returns>
        [SuppressMessage("Microsoft.Usage","CA2225:OperatorOverloadsHaveNamedAlternates")]
        public static ModbusDataAddress operator ++(ModbusDataAddress address) {
            // There is no wrap-around. Incrementing at MaxZeroBasedAddress throws
            // OverflowException and leaves the variable unchanged.
            return address.Add(1);
        }

        /// <summary>
        /// Subtract an integer from the zero based offset, retaining the same table type.
        /// </summary>
        /// <param name="address">The address subtract from</param>
        /// <param name="value">The value to subtract</param>
        /// <returns>A new modbus data address with a zero based address of this.ZeroBasedAddress - value
        /// and the same table type as address.Table</returns>
        public static ModbusDataAddress operator -(ModbusDataAddress address, int value) {
            return address.Subtract(value);
        }

        /// <summary>
        /// Subtract an integer from the zero based offset, retaining the same table type.
        /// </summary>
        /// <param name="address">The address subtract from</param>
        /// <param name="value">The value to subtract</param>
        /// <returns>A new modbus data address with a zero based address of this.ZeroBasedAddress - value
        /// and the same table type as address.Table</returns>
        public static ModbusDataAddress operator -(int value, ModbusDataAddress address) {
            return address.Subtract(value);
        }

        /// <summary>
        /// Substract one from the zero based offset, retaining the same table type.
        /// </summary>
        /// <param name="address">The address to decrement</param>
        /// <returns>A new modbus data address with a zero based address of this.ZeroBasedAddress - 1
        /// and the same table type as address.Table</returns>
        [SuppressMessage("Microsoft.Usage","CA2225:OperatorOverloadsHaveNamedAlternates")]
        public static ModbusDataAddress operator --(ModbusDataAddress address) {
            // Decrementing at MinZeroBasedAddress throws OverflowException rather than moving to
            // another table.
            return address.Subtract(1);
        }

        /// <summary>
        /// Creates a ModbusDataAddress for the given table type and zero-based offset within that
        /// table.
        /// </summary>
        /// <param name="tableType">The table type, for example <see cref="ModbusDataTableType.CoilStatus"/></param>
        /// <param name="address">The zero-based address</param>
        /// <returns>The newly created modbus data address</returns>
        public static ModbusDataAddress FromZeroBasedAddress(ModbusDataTableType tableType, int address) {
            return new ModbusDataAddress(tableType, address);
        }

        /// <summary>
        /// Creates a ModbusDataAddress for the given table type and zero-based offset within that
        /// table.
        /// </summary>
        /// <param name="tableType">The table type, for example <see cref="ModbusDataTableType.CoilStatus"/></param>
        /// <param name="address">The zero-based address</param>
        /// <param name="result">The newly created modbus data address if conversion is successful.</param>
        /// <returns>True if the conversion is successful, false otherwise</returns>
        public static bool TryConvertFromZeroBasedAddress(ModbusDataTableType tableType, int address, out ModbusDataAddress result) {
            // The bounds are inclusive and identical to the constructor's, so the constructor
            // cannot throw on this path.
            if (address >= tableType.MinZeroBasedAddress && address <= tableType.MaxZeroBasedAddress) {
                result = new ModbusDataAddress(tableType, address);
                return true;
            }
            // The default value is assigned only to satisfy the out parameter. Callers must ignore
            // result when false is returned.
            result = new ModbusDataAddress();
            return false;
        }

        /// <summary>
        /// Create a ModbusDataAddress from a Modicon style 16-bit address (values between
        /// 1-9999 that encode address type and zero-based offset within that type in the
        /// thousands place and remaining digits respectively).
        /// </summary>
        /// <param name="address">The Modicon style address</param>
        /// <returns>The newly created modbus data address</returns>
        public static ModbusDataAddress FromModiconAddress(int address) {
            ModbusDataAddress result;
            if (!TryConvertFromModiconAddress(address, out result)) {
                // Thrown when no standard table's Modicon range contains the address.
                throw new System.ArgumentOutOfRangeException("address");
            }
            return result;
        }

        /// <summary>
        /// Try and convert a Modicon 16-bit address into a <see cref="ModbusDataAddress"/>.  This will fail
        /// if the address is out of range (for example, 11000 is not a valid coil status address).
        /// </summary>
        /// <param name="address">The address to convert</param>
        /// <param name="result">If the conversion is successful, this will be set to the converted address</param>
        /// <returns>True if the conversion is successful, false otherwise</returns>
        public static bool TryConvertFromModiconAddress(int address, out ModbusDataAddress result) {
            // The first standard table whose inclusive Modicon range contains the address wins, so
            // the order of StandardTypes decides the result if two ranges overlap. The offset is
            // measured from that table's MinModiconAddress, so the table's lowest Modicon address
            // becomes offset 0.
            foreach (var tableType in ModbusDataTableType.StandardTypes) {
                if (address >= tableType.MinModiconAddress && address <= tableType.MaxModiconAddress) {
                    result = new ModbusDataAddress(tableType, address - tableType.MinModiconAddress);
                    return true;
                }
            }
            // The parameterless constructor skips the range check and leaves both fields at their
            // default values, so result has meaning only when this method returns true.
            result = new ModbusDataAddress();
            return false;
        }

        /// <summary>
        /// Create a ModbusDataAddress from a Modicon style '24-bit' address (number encoding
        /// address type and zero based offset within that type as in a '16-bit' address, but padded
        /// at the beginning by digits to represent the address type).
        /// </summary>
        /// <param name="address">The 24-bit address</param>
        /// <returns>The newly created ModbusDataAddress</returns>
        public static ModbusDataAddress FromExtendedModiconAddress(int address) {
            ModbusDataAddress result;
            if (!TryConvertFromExtendedModiconAddress(address, out result)) {
                // Thrown when no standard table's extended range contains the address.
                throw new System.ArgumentOutOfRangeException("address");
            }
            return result;
        }

        /// <summary>
        /// Try and convert a Modicon-style '24-bit' address into a <see cref="ModbusDataAddress"/>.
        /// This will fail if the address is out of range (for example, 1,234,567 is not a valid address).
        /// 24-bit Modicon addresses are 16-bit Modicon addresses prefixed with additional digits to denote
        /// the address type.
        /// </summary>
        /// <param name="address">The 24-bit Modicon address</param>
        /// <param name="result">The resulting modbus data address</param>
        /// <returns>True if the conversion succeeds</returns>
        public static bool TryConvertFromExtendedModiconAddress(int address, out ModbusDataAddress result) {
            // The first standard table whose inclusive extended range contains the address wins,
            // as in the 16-bit form. Subtracting MinExtendedModiconAddress gives the zero-based
            // offset, so MinExtendedModiconAddress + 5 yields offset 5.
            foreach (ModbusDataTableType tableType in ModbusDataTableType.StandardTypes) {
                if (address >= tableType.MinExtendedModiconAddress && address <= tableType.MaxExtendedModiconAddress) {
                    result = new ModbusDataAddress(tableType, address - tableType.MinExtendedModiconAddress);
                    return true;
                }
            }
            result = new ModbusDataAddress();
            return false;
        }

        /// <summary>
        /// Try and convert an invariant string that represents a 24-bit Modicon address into a ModbusDataAddress.
        /// </summary>
        /// <param name="text">The string to parse</param>
        /// <param name="result">The resulting ModbusDataAddress</param>
        /// <returns>True if parsing was successful</returns>
        public static bool TryParseInvariant(string text, out ModbusDataAddress result) {
            int resultInt;
            // NumberStyles.Number with the invariant culture accepts surrounding whitespace, a
            // leading sign, comma group separators and a decimal point whose fraction is all
            // zeros. For example, " 1,234 " and "1234.00" both parse to 1234, while "1234.5" and a
            // null text make TryParse return false.
            if (int.TryParse(text, NumberStyles.Number, CultureInfo.InvariantCulture, out resultInt)) {
                if (TryConvertFromExtendedModiconAddress(resultInt, out result)) {
                    return true;
                }
            }
            // Reached both when the text is not an integer and when the integer falls in no
            // table's extended range.
            result = new ModbusDataAddress();
            return false;
        }
    }
}
