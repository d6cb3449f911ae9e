using System;

namespace Instrumentation.Protocols.Lorledor
{
	/// <summary> LORLEDOR-Star Modbus device options. </summary>
	/// <remarks> Names match the reference document. </remarks>
	/// <seealso cref="LorledorStarModbusHoldingRegister.DeviceOptions"/>
	[Flags]
	public enum LorledorStarModbusDeviceOption : short
	{
		/// <summary>
		/// Bit flags written together into the DeviceOptions holding register.
		/// </summary>
		FastDownload       = 0x0001,
		OneSecondSampling  = 0x0002,
		RecordNumbers      = 0x0004,
		HalvedLocationNames = 0x0008
	}
}
