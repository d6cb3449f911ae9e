namespace Instrumentation.Protocols.Lorledor
{
	/// <summary> LORLEDOR-Star Modbus relay modes. </summary>
	/// <remarks> Names match the reference document. </remarks>
	/// <seealso cref="LorledorStarModbusHoldingRegister.RelayMode"/>
	public enum LorledorStarModbusRelayMode : short
	{
		/// <summary>
		/// Values are discrete mode codes, not combinable flags.
		/// </summary>
		ThresholdAlarming = 0,
		Modbus = 16,
		Pump   = 32
	}
}
