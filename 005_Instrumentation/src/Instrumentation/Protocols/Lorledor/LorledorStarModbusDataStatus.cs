using System ;

namespace Instrumentation.Protocols.Lorledor
{
	/// <summary> LORLEDOR-Star Modbus data statuses. </summary>
	/// <remarks> Names match the reference document. </remarks>
	/// <seealso cref="LorledorStarModbusMsgCommandID"/>
	/// <seealso cref="LorledorStarModbusInputRegister.Status"/>
	[Flags]
	public enum LorledorStarModbusDataStatus : short
	{
		/// <summary>
		/// Bit flags; several can be set in one status word, so test with a mask.
		/// </summary>
		BadLaser      = 0x0001,
		BadFlow       = 0x0002,
		Overflow      = 0x0004,
		Service       = 0x0008,
		ThresholdHigh = 0x0010,
		ThresholdLow  = 0x0020,
		SamplerError  = 0x0040
	}
}
