using System;

namespace Instrumentation.Protocols.Lorledor
{
	/// <summary> LORLEDOR-Star Modbus device statuses. </summary>
	/// <remarks> Names match the reference document. </remarks>
	/// <seealso cref="LorledorStarModbusMsgCommandID"/>
	/// <seealso cref="LorledorStarModbusHoldingRegister.DeviceStatus"/>
	[Flags]
	public enum LorledorStarModbusDeviceStatus : short
	{
		/// <summary>
		/// Bit flags; bits 0x0010 to 0x0040 are not named here.
		/// </summary>
		Running     = 0x0001,
		Sampling    = 0x0002,
		NewData     = 0x0004,
		DeviceError = 0x0008,
		CycleStatus = 0x0080,
		Pausing     = 0x0100
	}
}
