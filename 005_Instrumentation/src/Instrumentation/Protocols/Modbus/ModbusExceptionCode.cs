namespace Instrumentation.Protocols.Modbus
{
	/// <summary> Modbus exception codes. </summary>
	/// <remarks> Names match the reference document. </remarks>
	public enum ModbusExceptionCode : byte
	{
		/// <summary>
		/// Protocol exception codes as defined by the Modbus standard; 9 is unassigned there.
		/// </summary>
		IllegalFunction                      = 1,
		IllegalDataAddress                   = 2,
		IllegalDataValue                     = 3,
		SlaveDeviceFailure                   = 4,
		Acknowledge                          = 5,
		SlaveDeviceBusy                      = 6,
		NegativeAcknowledge                  = 7,
		MemoryParityError                    = 8,
		GatewayPathUnavailable               = 10,
		GatewayTargetDeviceFailedToRespond   = 11
	}
}
