/*
 * Shared base for Modbus response packets: it hands the function code and buffer to the base
 * packet and marks itself as a response.
 */
using Bribelio.Core;
using System;

namespace Bribelio.Instrumentation.Modbus.Packets
{
	public abstract class ModbusResponseMessagePacket : ModbusMessagePacket
	{
		protected ModbusResponseMessagePacket(ModbusFunctionCode functionCode, ImmutableByteBuffer binary) 
			: base(functionCode, binary)
		{

		}

		public override Boolean IsResponse
		{
			get
			{
				// Fixed for every subclass unless one overrides it again.
				return true;
			}
		}
	}
}
