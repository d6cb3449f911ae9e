namespace Instrumentation.Protocols.Lorledor
{
	/// <summary>
	///  *Coil(1-10001)
	/// </summary>
	public enum LorledorStarModbusCoil
	{
		/// <summary>
		/// Enum values are 1-based coil numbers; the protocol address is the value minus one.
		/// </summary>
		Relay1 = 1,   // RW 0x0000
		Relay2 = 2,   // RW 0x0001
		Relay3 = 3,   // RW 0x0002
		Relay4 = 4    // RW 0x0003
	}
}
