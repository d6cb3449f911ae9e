/*
 * Holding-register numbers in the Modbus 4xxxx convention, where the zero-based wire address is
 * the value minus 40001. Command at 40002, for example, is address 0x0001.
 */
namespace Instrumentation.Protocols.Lorledor
{
	public enum LorledorStarModbusHoldingRegister
	{
		MapVersion              = 40001,
		Command                 = 40002,
		DeviceStatus            = 40003,
		FirmwareVersion         = 40004,
		SerialNumberHigh        = 40005,
		SerialNumberLow         = 40006,
		/// <summary>
		/// ProductName and ModelName each span the eight registers up to the next member
		/// (40007–40014 and 40015–40022).
		/// </summary>
		ProductName             = 40007,
		ModelName               = 40015,
		FlowRate                = 40023,
		RecordCount             = 40024,
		RecordIndex             = 40025,
		LocationNumber          = 40026,
		/// <summary>
		/// High and Low members form pairs of consecutive registers that hold the two halves of one
		/// value.
		/// </summary>
		ClockHigh               = 40027,
		ClockLow                = 40028,
		InitialDelayHigh        = 40029,
		InitialDelayLow         = 40030,
		HoldTimeHigh            = 40031,
		HoldTimeLow             = 40032,
		SampleTimeHigh          = 40033,
		SampleTimeLow           = 40034,
		DataSetHigh             = 40035,
		DataSetLow              = 40036,
		RelayMode               = 40037,
		RelayParameters         = 40038,
		LaserReferenceVoltage   = 40039,
		ViewVolume              = 40040,
		FlowRateUnits           = 40041,
		CalibrationReference    = 40043,
		AssumedParticleDensity  = 40044,
		CalibrationDueDate      = 40047,
		PrinterOptions          = 40049,
		DeviceOptions           = 40050,
		NumberOfCyclesRAC       = 40053,
		/// <summary>
		/// LocationNameCount sits just before the LocationNames block at 40200. The members from
		/// 41001 on mark the starts of further blocks.
		/// </summary>
		LocationNameCount       = 40199,
		LocationNames           = 40200,
		DataTypes               = 41001,
		DataUnits               = 42001,
		SampleTimeUnit          = 42003,
		DataEnables             = 43001,
		LowThresholds           = 44009,
		HighThresholds          = 45009,
		ManifoldSequence        = 46001
	}
}
