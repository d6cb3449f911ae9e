using System;
using System.Collections.Generic;

namespace Bribelio.Instrumentation.Modbus
{
	/// <summary>
	/// Bit values read from consecutive addresses, the first at StartingAddress.
	/// </summary>
	public class ModbusBitCollection : ReadOnlyModbusBitCollection
	{
		public ModbusBitCollection(ModbusDataAddress startingAddress)
			: base(startingAddress, new List<bool>())
		{
		}

		public void Add(bool bit)
		{
			Bits.Add(bit);
		}
	}
}
