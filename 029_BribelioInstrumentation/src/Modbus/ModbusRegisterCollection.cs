using System;
using System.Collections.Generic;

namespace Bribelio.Instrumentation.Modbus
{
	/// <summary>
	/// Register values read from consecutive addresses, the first at StartingAddress.
	/// </summary>
	public class ModbusRegisterCollection : ReadOnlyModbusRegisterCollection
	{
		public ModbusRegisterCollection(ModbusDataAddress startingAddress)
			: base(startingAddress, new List<short>())
		{
		}

		public void AddRange(IEnumerable<short> registers)
		{
			if (registers == null)
				throw new ArgumentNullException("registers");
			Registers.AddRange(registers);
		}
	}
}
