/*
 * The wrapper adds no copy and no checks of its own, so Count, the indexer, ToArray and
 * enumeration all read the wrapped List<short> as it is at that moment. Each register value is a
 * signed 16-bit short, so a register holding 0xFFFF reads as -1.
 */
using System;
using System.Collections;
using System.Collections.Generic;

namespace Bribelio.Instrumentation.Modbus
{
	/// <summary>
	/// Read-only view of register values from consecutive addresses, the first at
	/// StartingAddress; it shares the storage of the collection it wraps.
	/// </summary>
	public class ReadOnlyModbusRegisterCollection : IEnumerable<short>
	{
		/// <summary>
		/// GetStartingAddressFrom is evaluated before registers.Registers, so a null argument
		/// raises ArgumentNullException and not NullReferenceException.
		/// </summary>
		public ReadOnlyModbusRegisterCollection(ModbusRegisterCollection registers)
			: this(GetStartingAddressFrom(registers), registers.Registers)
		{
		}

		/// <summary>
		/// For subclasses that supply their own address and list; neither argument is checked.
		/// </summary>
		protected ReadOnlyModbusRegisterCollection(ModbusDataAddress startingAddress, List<short> registers)
		{
			m_startingAddress = startingAddress;
			m_registers = registers;
		}

		public ModbusDataAddress StartingAddress
		{
			get { return m_startingAddress; }
		}

		public int Count
		{
			get { return m_registers.Count; }
		}

		public short this[int index]
		{
			// Index 0 is the register at StartingAddress; an index below 0 or at least Count
			// throws from the list.
			get { return m_registers[index]; }
		}

		public short[] ToArray()
		{
			return m_registers.ToArray();
		}

		public IEnumerator<short> GetEnumerator()
		{
			return m_registers.GetEnumerator();
		}

		IEnumerator IEnumerable.GetEnumerator()
		{
			return GetEnumerator();
		}

		/// <summary>
		/// Gives subclasses the list object itself, so they can change what every view over it
		/// returns.
		/// </summary>
		protected List<short> Registers
		{
			get { return m_registers; }
		}

		private static ModbusDataAddress GetStartingAddressFrom(ModbusRegisterCollection registers)
		{
			if (registers == null)
				throw new ArgumentNullException("registers");
			return registers.StartingAddress;
		}

		private ModbusDataAddress m_startingAddress;
		private List<short> m_registers;
	}
}
