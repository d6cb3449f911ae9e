/*
 * Numbers the Lorledor-Star request messages densely from 0 to 50, with each value used once.
 * Casting between this enum and LorledorStarModbusCommand does not keep the meaning: SaveAll is 24
 * here but 1 there, and DeleteData is 36 here but 3 there.
 */
namespace Instrumentation.Protocols.Lorledor
{
	public enum LorledorStarModbusMsgCommandID
	{
		/// <summary>
		/// These are internal message identifiers, not protocol values; they are listed
		/// independently of LorledorStarModbusCommand.
		/// </summary>
		PumpStart                 =  0,
		PumpStop                  =  1,
		ExternalCounterStart      =  2,
		ExternalCounterStop       =  3,
		InstrumentStart           =  4,
		InstrumentStop            =  5,
		SetModeRemote             =  6,
		SetModeLocal              =  7,
		GetDeviceInfo             =  8,
		GetSerialNumber           =  9,
		/// <summary>
		/// Clock, initial delay, hold time and sample time are each set through separate High and
		/// Low messages, matching the paired holding registers.
		/// </summary>
		SetClockHigh              = 10,
		SetClockLow               = 11,
		SaveClock                 = 12,
		SetInitialDelayHigh       = 13,
		SetInitialDelayLow        = 14,
		SetHoldTimeHigh           = 15,
		SetHoldTimeLow            = 16,
		SetSampleTimeHigh         = 17,
		SetSampleTimeLow          = 18,
		GetLocationNumber         = 19,
		GetLocationNameCount      = 20,
		GetLocationName           = 21,
		SetLocationName           = 22,
		SetLocationNumber         = 23,
		SaveAll                   = 24,
		SetDataIndex              = 25,
		SetBaudRate19200          = 26,
		SetBaudRate57600          = 27,
		SetBaudRate115200         = 28,
		SetManifoldSequence       = 29,
		GetManifoldSequence       = 30,
		GetDeviceStatus           = 31,
		GetData                   = 32,
		GetDataEnables            = 33,
		GetDataTypes              = 34,
		GetDataUnits              = 35,
		DeleteData                = 36,
		/// <summary>
		/// Relay mode messages select between the modes in LorledorStarModbusRelayMode.
		/// </summary>
		RelayModeThresholdAlarming = 37,
		RelayModeModbus           = 38,
		/// <summary>
		/// SetRelay1 to SetRelay4 match the four LorledorStarModbusCoil relays by name only; those
		/// coils have values 1–4, not 39–42.
		/// </summary>
		SetRelay1                 = 39,
		SetRelay2                 = 40,
		SetRelay3                 = 41,
		SetRelay4                 = 42,
		SetNumberOfCyclesRAC      = 43,
		GetRecordCount            = 44,
		EnableOneSecondDataUpdate  = 45,
		DisableOneSecondDataUpdate = 46,
		PauseRAC                  = 47,
		ResumeSamplingRAC         = 48,
		InstrumentStartValidating = 49,
		InstrumentStopValidating  = 50
	}
}
