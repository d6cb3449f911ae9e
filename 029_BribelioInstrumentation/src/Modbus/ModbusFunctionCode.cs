#region Using Directives

using System;
using System.Collections.Generic;
using System.Collections.ObjectModel;
using System.Globalization;
using System.Reflection;
using System.Diagnostics.CodeAnalysis;

using Bribelio.Core;
using Bribelio.Core.Resources;
using Bribelio.Instrumentation.Modbus;

#endregion

namespace Bribelio.Instrumentation.Modbus
{
	/// <summary>
	/// Value type over one function code byte. Equality and hashing ignore bit 7, so a code and its
	/// exception-flagged form compare equal, e.g. 3 == 131.
	/// </summary>
	public struct ModbusFunctionCode
	{
		#region Constructors

		private ModbusFunctionCode(
			byte functionCodeValue,
			bool isReadFunction, 
			bool isWriteFunction,
			ModbusDataTableType tableTypeSupported,
			Resource<string> nameResource)
		{
			// This check covers constructed values only; a default instance still has a null name
			// resource.
			if (nameResource == null)
			{
				throw new ArgumentNullException("nameResource");
			}

			m_value = functionCodeValue;
			m_isReadFunction = isReadFunction;
			m_isWriteFunction = isWriteFunction;
			m_tableTypeSupported = tableTypeSupported;
			m_nameResource = nameResource;
		}

		#endregion

		public string Name
		{
			get
			{
				return ToString();
			}
		}

		public override string ToString()
		{
			// Name and ToString follow CurrentUICulture; ToInvariantString gives
			// culture-independent text.
			return ToString(CultureInfo.CurrentUICulture);
		}

		public string ToString(CultureInfo culture)
		{
			// default(ModbusFunctionCode) skips the constructor and leaves the name resource null;
			// the unknown name is used instead of throwing.
			if (m_nameResource == null)
			{
				return s_unknownNameResource.FetchValue(culture);
			}
			return m_nameResource.FetchValue(culture);
		}

		public string ToInvariantString()
		{
			return ToString(CultureInfo.InvariantCulture);
		}

		#region Explicit Conversion Methods

		public byte NumericValue
		{
			get
			{
				return m_value;
			}
		}

		/// <summary>
		/// This is the raw byte, with bit 7 included when it is set.
		/// </summary>
		public byte ToBinary()
		{
			return NumericValue;
		}

		#endregion

		/// <summary>
		/// Returns true if this function is one of the standard Modbus function codes.
		/// </summary>
		public bool IsStandard
		{
			get
			{
				// Contains uses the masked Equals, so flagged forms such as 129 also count as
				// standard.
				return StandardCodes.Contains(this);
			}
		}

		/// <summary>
		/// Returns true if this function is NOT a standard Modbus function code.
		/// </summary>
		public bool IsNotStandard
		{
			get
			{
				return !IsStandard;
			}
		}

		/// <summary>
		/// Returns true if this function is a data table read function.
		/// </summary>
		public bool IsReadFunction
		{
			get
			{
				return m_isReadFunction;
			}
		}

		/// <summary>
		/// Returns true if this function is a data table write function.
		/// </summary>
		public bool IsWriteFunction
		{
			get
			{
				return m_isWriteFunction;
			}
		}

		/// <summary>
		/// Returns a <see cref="ModbusDataTableType" /> representing the type of Modbus
		/// data table that this function supports.
		/// </summary>
		public ModbusDataTableType DataTableSupported
		{
			get
			{
				return m_tableTypeSupported;
			}
		}

		#region Exception Flag Methods

		/// <summary>
		/// Returns true if this function code has the Modbus Exception Flag (bit 7)
		/// set.
		/// </summary>
		[SuppressMessage("Microsoft.Naming", "CA1726:UsePreferredTerms", MessageId = "Flag")]
		public bool HasExceptionFlag
		{
			get
			{
				return ((m_value & ExceptionBitmask) != 0);
			}
		}

		/// <summary>
		/// Returns this <see cref="ModbusFunctionCode" /> with the Modbus
		/// Exception Flag (bit 7) added.
		/// </summary>
		[SuppressMessage("Microsoft.Naming", "CA1726:UsePreferredTerms", MessageId = "Flag")]
		public ModbusFunctionCode AddExceptionFlag()
		{
			// Writing to the copy leaves the receiver unchanged; 3 becomes 131, and 131 stays 131.
			ModbusFunctionCode copy = this;
			copy.m_value |= ExceptionBitmask;
			return copy;
		}

		/// <summary>
		/// Returns this <see cref="ModbusFunctionCode" /> with the Modbus
		/// Exception Flag (bit 7) removed.
		/// </summary>
		[SuppressMessage("Microsoft.Naming", "CA1726:UsePreferredTerms", MessageId = "Flag")]
		public ModbusFunctionCode RemoveExceptionFlag()
		{
			ModbusFunctionCode copy = this;
			// 131 & 127 = 3; a code without the flag is returned with the same value.
			copy.m_value &= FunctionBitmask;
			return copy;
		}

		#endregion

		#region Equality Members

		/// <summary>
		/// Bit 7 is masked here too, so that codes that are equal under Equals also share a hash: 3
		/// and 131 hash alike.
		/// </summary>
		public override int GetHashCode()
		{
			return (m_value & FunctionBitmask).GetHashCode();
		}

		public bool Equals(ModbusFunctionCode value)
		{
			// Masking with 127 drops the exception flag, e.g. 131 & 127 = 3.
			byte value1 = (byte)(this.m_value & FunctionBitmask);
			byte value2 = (byte)(value.m_value & FunctionBitmask);

			return (value1 == value2);
		}

		public override bool Equals(object obj)
		{
			// check for null
			if (obj == null)
			{
				return false;
			}

			// check type
			if (!(obj is ModbusFunctionCode))
			{
				return false;
			}

			// call typed overload
			ModbusFunctionCode value = (ModbusFunctionCode)obj;
			return Equals(value);
		}

		public static bool Equals(ModbusFunctionCode value1, ModbusFunctionCode value2)
		{
			return value1.Equals(value2);
		}

		public static bool operator ==(ModbusFunctionCode value1, ModbusFunctionCode value2)
		{
			return value1.Equals(value2);
		}

		public static bool operator !=(ModbusFunctionCode value1, ModbusFunctionCode value2)
		{
			return !value1.Equals(value2);
		}

		#endregion

		/// <summary>
		/// Creates an instance of <see cref="ModbusFunctionCode" /> that has no functional
		/// significance, other than carrying the binary value.
		/// </summary>
		public static ModbusFunctionCode From(byte numericValue)
		{
			// create a new transient value and see if it's one of the standard codes
			ModbusFunctionCode functionCode = new ModbusFunctionCode(
				numericValue,
				false,
				false,
				default(ModbusDataTableType),
				s_unknownNameResource);

			// equality ignores the exception flag, so merely checking for Contains() is not
			// sufficient. I need to get the actual instance from the list
			int index = StandardCodes.IndexOf(functionCode);
			// IndexOf relies on the masked Equals, so input 131 finds ReadHoldingRegisters at its
			// index.
			if (index >= 0)
			{
				ModbusFunctionCode output = StandardCodes[index];

				// preserve the exception flag
				if (functionCode.HasExceptionFlag)
				{
					// Standard entries never carry bit 7, so the flag from the input byte is
					// re-applied: 131 returns ReadHoldingRegisters with value 131, not plain 3.
					output = output.AddExceptionFlag();
				}

				return output;
			}

			// not a standard code
			return functionCode;
		}

		public static ReadOnlyCollection<ModbusFunctionCode> StandardCodes
		{
			get
			{
				// Lazily create the list.
				//
				// Note: no locking is present to protect this collection, because it is read-only
				//       and should have the same contents between subsequent initializations.
				if (s_collection == null)
				{
					// use reflection to scan all public static fields that are members of this
					// class, and then add them by value to my collection
					List<ModbusFunctionCode> tempList = new List<ModbusFunctionCode>();
					// GetFields() with no binding flags returns public fields only. Any public
					// static field of this type added later becomes a standard code automatically.
					foreach (FieldInfo field in typeof(ModbusFunctionCode).GetFields())
					{
						// skip non-ModbusFunctionCode fields
						if (!field.FieldType.Equals(typeof(ModbusFunctionCode)))
						{
							continue;
						}

						// skip private fields
						if (field.IsPublic == false)
						{
							continue;
						}

						// get the field value and add it by value
						ModbusFunctionCode value = (ModbusFunctionCode)field.GetValue(null);
						tempList.Add(value);
					}

					// make it a read-only collection
					s_collection = new ReadOnlyCollection<ModbusFunctionCode>(tempList);
				}

				return s_collection;
			}
		}

		#region Members

		/// <summary>
		/// Bit 7 (128) marks an exception; the low seven bits (127) hold the function number.
		/// </summary>
		public const byte ExceptionBitmask = 128;
		public const byte FunctionBitmask  = 127;

		private byte m_value;
		private bool m_isReadFunction;
		private bool m_isWriteFunction;

		private Resource<string> m_nameResource;
		private ModbusDataTableType m_tableTypeSupported;

		/// <summary>
		/// This holds a resource string to be used as the name for function codes
		/// that are not standard Modbus codes.
		/// </summary>
		private static readonly Resource<string> s_unknownNameResource = ResourceServices.Strings.FetchResource("ModbusFunctionNameUnknown");

		#region Standard Codes

		/// <summary>
		/// All standard values are below 128, so none carries the exception flag.
		/// </summary>
		public static readonly ModbusFunctionCode ReadCoils =
			new ModbusFunctionCode(1, true, false, ModbusDataTableType.Coils, ResourceServices.Strings.FetchResource("ModbusFunctionNameReadCoils"));
		public static readonly ModbusFunctionCode ReadDiscreteInputs =
			new ModbusFunctionCode(2, true, false, ModbusDataTableType.DiscreteInputs, ResourceServices.Strings.FetchResource("ModbusFunctionNameReadDiscreteInputs"));
		public static readonly ModbusFunctionCode ReadHoldingRegisters =
			new ModbusFunctionCode(3, true, false, ModbusDataTableType.HoldingRegisters, ResourceServices.Strings.FetchResource("ModbusFunctionNameReadHoldingRegisters"));
		public static readonly ModbusFunctionCode ReadInputRegisters =
			new ModbusFunctionCode(4, true, false, ModbusDataTableType.InputRegisters, ResourceServices.Strings.FetchResource("ModbusFunctionNameReadInputRegisters"));
		public static readonly ModbusFunctionCode WriteSingleCoil =
			new ModbusFunctionCode(5, false, true, ModbusDataTableType.Coils, ResourceServices.Strings.FetchResource("ModbusFunctionNameWriteSingleCoil"));
		public static readonly ModbusFunctionCode WriteSingleRegister =
			new ModbusFunctionCode(6, false, true, ModbusDataTableType.HoldingRegisters, ResourceServices.Strings.FetchResource("ModbusFunctionNameWriteSingleRegister"));
		public static readonly ModbusFunctionCode WriteMultipleCoils =
			new ModbusFunctionCode(15, false, true, ModbusDataTableType.Coils, ResourceServices.Strings.FetchResource("ModbusFunctionNameWriteMultipleCoils"));
		public static readonly ModbusFunctionCode WriteMultipleRegisters =
			new ModbusFunctionCode(16, false, true, ModbusDataTableType.HoldingRegisters, ResourceServices.Strings.FetchResource("ModbusFunctionNameWriteMultipleRegisters"));

		#endregion

		/// <summary>
		/// Holds a <see cref="ReadOnlyCollection{T}" /> that enumerates the set of
		/// standard Modbus function codes.
		/// </summary>
		private static ReadOnlyCollection<ModbusFunctionCode> s_collection = null;

		#endregion
	}
}
