namespace Instrumentation.Protocols.Lorledor
{
	/// <summary> LORLEDOR-Star Modbus commands. </summary>
	/// <remarks> Names match the reference document. </remarks>
	/// <seealso cref="LorledorStarModbusMsgCommandID"/>
	/// <seealso cref="LorledorStarModbusHoldingRegister"/>
	public enum LorledorStarModbusCommand : short
	{
		/// <summary> Save all parameters. </summary>
		SaveAll = 1,

		/// <summary> Restore factory defaults. </summary>
		Restore = 2,

		/// <summary> Delete all data. </summary>
		DeleteData = 3,

		/// <summary> Save basic parameters. </summary>
		SaveParameters = 4,

		/// <summary> Place sensor in remote mode. </summary>
		RemoteMode = 5,

		/// <summary> Place sensor in local mode. </summary>
		LocalMode = 6,

		/// <summary> (Retired) Start pump. </summary>
		PumpStart = 7,

		/// <summary> (Retired) Stop pump. </summary>
		PumpStop = 8,

		/// <summary> (Retired) Start external counter. </summary>
		ExternalCounterStart = 9,

		/// <summary> (Retired) Stop external counter. </summary>
		ExternalCounterStop = 10,

		/// <summary> (Retired) Start RAC. </summary>
		InstrumentStart = 11,

		/// <summary> (Retired) Stop RAC. </summary>
		InstrumentStop = 12,

		/// <summary> Sync internal clock. </summary>
		SetClock = 13,

		/// <summary> (Retired) Pause RAC. </summary>
		InstrumentPause = 15,

		/// <summary> (Retired) Resume RAC sampling. </summary>
		InstrumentResumeSampling = 16,

		/// <summary> (Retired) Start RAC validation. </summary>
		InstrumentStartValidation = 17,

		/// <summary> (Retired) Stop RAC validation. </summary>
		InstrumentStopValidation = 18,

		/// <summary> Set communications to 19200. </summary>
		SetBaudRate19200 = 192,

		/// <summary> Set communications to 57600. </summary>
		SetBaudRate57600 = 576,

		/// <summary> Set communications to 115200. </summary>
		SetBaudRate115200 = 1152
	}
}
