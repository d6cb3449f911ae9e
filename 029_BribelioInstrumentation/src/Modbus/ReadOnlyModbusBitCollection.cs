/*
 * Every read (Count, the indexer, ToArray, enumeration) goes straight to the wrapped List<bool>,
 * so changes made to that list later show through this view. ToArray is the way to take a fixed
 * copy.
 */
using System;
using System.Collections;
using System.Collections.Generic;

namespace Bribelio.Instrumentation.Modbus
{
	/// <summary>
	/// Read-only view of bit values from consecutive addresses, the first at StartingAddress; it
	/// shares the storage of the collection it wraps.
	/// </summary>
	public class ReadOnlyModbusBitCollection : IEnumerable<bool>
	{
		/// <summary>
		/// C# evaluates the arguments from left to right, so GetStartingAddressFrom runs before
		/// bits.Bits is read, and a null collection throws ArgumentNullException rather than
		/// NullReferenceException.
		/// </summary>
		public ReadOnlyModbusBitCollection(ModbusBitCollection bits)
			: this(GetStartingAddressFrom(bits), bits.Bits)
		{
		}

		/// <summary>
		/// Lets a subclass supply its own address and list; neither is checked for null.
		/// </summary>
		protected ReadOnlyModbusBitCollection(ModbusDataAddress startingAddress, List<bool> bits)
		{
			m_startingAddress = startingAddress;
			m_bits = bits;
		}

		public ModbusDataAddress StartingAddress
		{
			get { return m_startingAddress; }
		}

		public int Count
		{
			get { return m_bits.Count; }
		}

		public bool this[int index]
		{
			// Index 0 is the bit at StartingAddress; an index outside 0 to Count - 1 throws from
			// the list.
			get { return m_bits[index]; }
		}

		public bool[] ToArray()
		{
			return m_bits.ToArray();
		}

		public IEnumerator<bool> GetEnumerator()
		{
			return m_bits.GetEnumerator();
		}

		IEnumerator IEnumerable.GetEnumerator()
		{
			return GetEnumerator();
		}

		/// <summary>
		/// Hands subclasses the list object itself, so they can change what this view shows.
		/// </summary>
		protected List<bool> Bits
		{
			get { return m_bits; }
		}

		private static ModbusDataAddress GetStartingAddressFrom(ModbusBitCollection bits)
		{
			if (bits == null)
				throw new ArgumentNullException("bits");
			return bits.StartingAddress;
		}

		private ModbusDataAddress m_startingAddress;
		private List<bool> m_bits;
	}
}
