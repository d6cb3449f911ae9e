/*
 * Builds Modbus driver command messages for the STAR particle counters from a command ID, using a
 * fixed register map. Device commands are codes written to holding register 40002, inquiries are
 * register reads, and a few settings go to their own registers or to coils 1–4. The builder holds
 * the driver ID, device address and map version, so callers set these before building. From map
 * version 138 on, GetData reads two more registers and the enable, type and unit tables move to
 * other addresses. The overloads chain: the Boolean form falls back to the Int16 form, which falls
 * back to the plain form, which returns null for unknown IDs.
 */
using System;


namespace Instrumentation.Protocols.Lorledor
{
	/// <summary>
	/// Class containing constants related to the LORLEDOR STAR Modbus protocol.
	/// </summary>
	public class LorledorStarModbusConstants
	{
		public const Int32 MinDeviceAddress = 1;
		/// <summary>
		/// Narrower than the generic 0–255 range in ModbusConstants, and excludes the broadcast
		/// address 0.
		/// </summary>
		public const Int32 MaxDeviceAddress = 63;

		/// <summary>
		/// This is twice MaxDataItems (36 × 2 = 72); GetData and the enable, type and unit reads
		/// all use this count.
		/// </summary>
		public const Int32 MaxDataRegisters = 72;
		public const Int32 MaxDataItems = 36;
		public const Int32 MaxParticleChannels = 16;
		public const Int32 MaxAnalogChannels = 16;

		public const Int32 MaxProductNameLength = 16;
		/// <summary>
		/// Name lengths are twice their register counts: 16 characters fit in 8 registers and 8
		/// characters in 4, so each 16-bit register holds two characters.
		/// </summary>
		public const Int32 MaxProductNameRegisters = 8;

		public const Int32 MaxModelNameLength = 16;
		public const Int32 MaxModelNameRegisters = 8;

		public const Int32 MaxLocationNames = 200;
		public const Int32 MaxLocationNameLength = 8;
		public const Int32 MaxLocationNameRegisters = 4;

		public const Int32 MaxManifoldSequencePositions = 256;

		//
		// Constructor
		//
		private LorledorStarModbusConstants()
		{
		}
	}




	/// <summary>
	/// Utility class to create Driver Command messages for the LORLEDOR STAR particle counters, using the Modbus protocol.
	/// </summary>
	public class LorledorStarModbusMsgBuilder
	{
		private int m_iDriverID;
		private Int16 m_siDeviceAddress;
		private Int16 m_siModbusMapVersion;

		//
		// Constructor
		//
		public LorledorStarModbusMsgBuilder()
		{
			// Defaults are driver ID -1, device address 1 (the lowest valid STAR address) and map
			// version 100. Because 100 is below 138, the older register layout is used until a
			// caller sets the version.
			this.m_iDriverID = -1;
			this.m_siDeviceAddress = 1;
			this.m_siModbusMapVersion = 100;
		}

		//
		// Attributes
		//
		public int DriverID
		{
			get { return this.m_iDriverID; }
			set { this.m_iDriverID = value; }
		}

		public int DeviceAddress
		{
			get { return this.m_siDeviceAddress; }
			// The value is cast to Int16 and used as the device address of every message built
			// afterwards.
			set { this.m_siDeviceAddress = (Int16)(value); }
		}

		public Int16 ModbusMapVersion
		{
			get { return this.m_siModbusMapVersion; }
			set { this.m_siModbusMapVersion = value; }
		}

		//
		// Implementation
		//
		public Modbus.DriverMsgCommandModbus BuildMessage(LorledorStarModbusMsgCommandID iCommandID)
		{
			Int32 iRegisterCount;

			switch (iCommandID)
			{
				// Device Control Commands
				case LorledorStarModbusMsgCommandID.PumpStart:
					// Device control writes a command code into holding register 40002: 7/8 for
					// the pump, 9/10 for the external counter, 11/12 for the instrument, and 5/6
					// for remote or local mode. Later cases use the same register for other codes.
					return new Modbus.DriverMsgCommandModbusWriteReg(this.m_iDriverID, null, this.m_siDeviceAddress, 40002, 7);
				case LorledorStarModbusMsgCommandID.PumpStop:
					return new Modbus.DriverMsgCommandModbusWriteReg(this.m_iDriverID, null, this.m_siDeviceAddress, 40002, 8);

				case LorledorStarModbusMsgCommandID.ExternalCounterStart:
					return new Modbus.DriverMsgCommandModbusWriteReg(this.m_iDriverID, null, this.m_siDeviceAddress, 40002, 9);
				case LorledorStarModbusMsgCommandID.ExternalCounterStop:
					return new Modbus.DriverMsgCommandModbusWriteReg(this.m_iDriverID, null, this.m_siDeviceAddress, 40002, 10);

				case LorledorStarModbusMsgCommandID.InstrumentStart:
					return new Modbus.DriverMsgCommandModbusWriteReg(this.m_iDriverID, null, this.m_siDeviceAddress, 40002, 11);
				case LorledorStarModbusMsgCommandID.InstrumentStop:
					return new Modbus.DriverMsgCommandModbusWriteReg(this.m_iDriverID, null, this.m_siDeviceAddress, 40002, 12);

				case LorledorStarModbusMsgCommandID.SetModeRemote:
					return new Modbus.DriverMsgCommandModbusWriteReg(this.m_iDriverID, null, this.m_siDeviceAddress, 40002, 5);
				case LorledorStarModbusMsgCommandID.SetModeLocal:
					return new Modbus.DriverMsgCommandModbusWriteReg(this.m_iDriverID, null, this.m_siDeviceAddress, 40002, 6);

				// General Inquiry Commands
				case LorledorStarModbusMsgCommandID.GetDeviceInfo:
					// Reads 50 registers starting at 40001, a block that covers the two registers
					// GetSerialNumber reads at 40005.
					return new Modbus.DriverMsgCommandModbusReadRegs(this.m_iDriverID, null, this.m_siDeviceAddress, 40001, 50);
				case LorledorStarModbusMsgCommandID.GetSerialNumber:
					return new Modbus.DriverMsgCommandModbusReadRegs(this.m_iDriverID, null, this.m_siDeviceAddress, 40005, 2);

				// Configuration Change Commands
				case LorledorStarModbusMsgCommandID.SaveClock:
					return new Modbus.DriverMsgCommandModbusWriteReg(this.m_iDriverID, null, this.m_siDeviceAddress, 40002, 13);

				case LorledorStarModbusMsgCommandID.SetBaudRate19200:
					// The written value is the baud rate divided by 100: 19200 → 192, 57600 → 576,
					// 115200 → 1152.
					return new Modbus.DriverMsgCommandModbusWriteReg(this.m_iDriverID, null, this.m_siDeviceAddress, 40002, 192);
				case LorledorStarModbusMsgCommandID.SetBaudRate57600:
					return new Modbus.DriverMsgCommandModbusWriteReg(this.m_iDriverID, null, this.m_siDeviceAddress, 40002, 576);
				case LorledorStarModbusMsgCommandID.SetBaudRate115200:
					return new Modbus.DriverMsgCommandModbusWriteReg(this.m_iDriverID, null, this.m_siDeviceAddress, 40002, 1152);

				case LorledorStarModbusMsgCommandID.GetLocationNumber:
					return new Modbus.DriverMsgCommandModbusReadRegs(this.m_iDriverID, null, this.m_siDeviceAddress, 40026, 1);

				case LorledorStarModbusMsgCommandID.GetLocationNameCount:
					return new Modbus.DriverMsgCommandModbusReadRegs(this.m_iDriverID, null, this.m_siDeviceAddress, 40199, 1);
				case LorledorStarModbusMsgCommandID.GetLocationName:
					// Reads the 4 registers (MaxLocationNameRegisters) of one name starting at
					// 40200; GetLocationNameCount reads the register just before, 40199.
					return new Modbus.DriverMsgCommandModbusReadRegs(this.m_iDriverID, null, this.m_siDeviceAddress, 40200, 4);

				case LorledorStarModbusMsgCommandID.SaveAll:
					return new Modbus.DriverMsgCommandModbusWriteReg(this.m_iDriverID, null, this.m_siDeviceAddress, 40002, 1);

				case LorledorStarModbusMsgCommandID.GetManifoldSequence:
					// 125 registers is the largest single read ModbusConstants allows, so this
					// covers 46001 to 46125.
					return new Modbus.DriverMsgCommandModbusReadRegs(this.m_iDriverID, null, this.m_siDeviceAddress, 46001, 125);

				// Data Retrieval Commands
				case LorledorStarModbusMsgCommandID.GetDeviceStatus:
					return new Modbus.DriverMsgCommandModbusReadRegs(this.m_iDriverID, null, this.m_siDeviceAddress, 40003, 1);
				case LorledorStarModbusMsgCommandID.GetData:
					// Below map version 138, this reads 72 registers from 30001 to 30072. At 138
					// or above it reads 74 registers, up to 30074, which is still under the
					// 125-register read limit.
					iRegisterCount = LorledorStarModbusConstants.MaxDataRegisters;
					if (m_siModbusMapVersion >= 138)
					{
						// Get two extra registers for 32-bit serial number when map version is at least 1.3.8.
						iRegisterCount += 2;
					}
					return new Modbus.DriverMsgCommandModbusReadRegs(this.m_iDriverID, null, this.m_siDeviceAddress, 30001, iRegisterCount);
				case LorledorStarModbusMsgCommandID.GetDataEnables:
					if (m_siModbusMapVersion >= 138)
					{
						// Data Enable registers address is different at map version 1.3.8.
						iRegisterCount = 43001;
					}
					else
					{
						iRegisterCount = 31001;
					}
					return new Modbus.DriverMsgCommandModbusReadRegs(this.m_iDriverID, null, this.m_siDeviceAddress, iRegisterCount, LorledorStarModbusConstants.MaxDataRegisters);
				case LorledorStarModbusMsgCommandID.GetDataTypes:
					if (m_siModbusMapVersion >= 138)
					{
						// Data Type registers address is different at map version 1.3.8.
						iRegisterCount = 41001;
					}
					else
					{
						iRegisterCount = 32001;
					}
					return new Modbus.DriverMsgCommandModbusReadRegs(this.m_iDriverID, null, this.m_siDeviceAddress, iRegisterCount, LorledorStarModbusConstants.MaxDataRegisters);
				case LorledorStarModbusMsgCommandID.GetDataUnits:
					if (m_siModbusMapVersion >= 138)
					{
						// Data Unit registers address is different at map version 1.3.8.
						iRegisterCount = 42001;
					}
					else
					{
						iRegisterCount = 33001;
					}
					return new Modbus.DriverMsgCommandModbusReadRegs(this.m_iDriverID, null, this.m_siDeviceAddress, iRegisterCount, LorledorStarModbusConstants.MaxDataRegisters);
				case LorledorStarModbusMsgCommandID.DeleteData:
					return new Modbus.DriverMsgCommandModbusWriteReg(this.m_iDriverID, null, this.m_siDeviceAddress, 40002, 3);

				// Threshold Alarming
				case LorledorStarModbusMsgCommandID.RelayModeThresholdAlarming:
					// Register 40037 selects the relay mode: 0 for threshold alarming, 16 for
					// Modbus.
					return new Modbus.DriverMsgCommandModbusWriteReg(this.m_iDriverID, null, this.m_siDeviceAddress, 40037, 0);
				case LorledorStarModbusMsgCommandID.RelayModeModbus:
					return new Modbus.DriverMsgCommandModbusWriteReg(this.m_iDriverID, null, this.m_siDeviceAddress, 40037, 16);

				case LorledorStarModbusMsgCommandID.GetRecordCount:
					return new Modbus.DriverMsgCommandModbusReadRegs(this.m_iDriverID, null, this.m_siDeviceAddress, 40024, 1);

				case LorledorStarModbusMsgCommandID.EnableOneSecondDataUpdate:
					// Register 40050 takes 2 to enable one-second updates and 0 to disable them.
					return new Modbus.DriverMsgCommandModbusWriteReg(this.m_iDriverID, null, this.m_siDeviceAddress, 40050, 2);
				case LorledorStarModbusMsgCommandID.DisableOneSecondDataUpdate:
					return new Modbus.DriverMsgCommandModbusWriteReg(this.m_iDriverID, null, this.m_siDeviceAddress, 40050, 0);

				// RAC Commands
				case LorledorStarModbusMsgCommandID.PauseRAC:
					// The RAC and validation commands reuse register 40002 with codes 15 to 18.
					return new Modbus.DriverMsgCommandModbusWriteReg(this.m_iDriverID, null, this.m_siDeviceAddress, 40002, 15);
					
				case LorledorStarModbusMsgCommandID.ResumeSamplingRAC:
					return new Modbus.DriverMsgCommandModbusWriteReg(this.m_iDriverID, null, this.m_siDeviceAddress, 40002, 16);
					
				case LorledorStarModbusMsgCommandID.InstrumentStartValidating:
					return new Modbus.DriverMsgCommandModbusWriteReg(this.m_iDriverID, null, this.m_siDeviceAddress, 40002, 17);
					
				case LorledorStarModbusMsgCommandID.InstrumentStopValidating:
					return new Modbus.DriverMsgCommandModbusWriteReg(this.m_iDriverID, null, this.m_siDeviceAddress, 40002, 18);
					
				


				default:
					// Unknown IDs, and IDs that need a value such as SetClockHigh, return null
					// here, so callers must check the result.
					return null;
			}
		}

		/// <summary>
		/// Builds single-register writes that carry a caller value. The value is a signed Int16, so
		/// register contents above 32767 are passed in negative two's-complement form, e.g. 65535
		/// as -1.
		/// </summary>
		public Modbus.DriverMsgCommandModbus BuildMessage(LorledorStarModbusMsgCommandID iCommandID, Int16 siWriteValue)
		{
			switch (iCommandID)
			{
				case LorledorStarModbusMsgCommandID.SetClockHigh:
					// Each High/Low pair sits in consecutive registers with High at the lower
					// address: clock 40027/40028, initial delay 40029/40030, hold time
					// 40031/40032, sample time 40033/40034. A 32-bit value therefore takes two
					// builds and two writes, e.g. 70000 as High 1 and Low 4464.
					return new Modbus.DriverMsgCommandModbusWriteReg(this.m_iDriverID, null, this.m_siDeviceAddress, 40027, siWriteValue);
				case LorledorStarModbusMsgCommandID.SetClockLow:
					return new Modbus.DriverMsgCommandModbusWriteReg(this.m_iDriverID, null, this.m_siDeviceAddress, 40028, siWriteValue);

				case LorledorStarModbusMsgCommandID.SetInitialDelayHigh:
					return new Modbus.DriverMsgCommandModbusWriteReg(this.m_iDriverID, null, this.m_siDeviceAddress, 40029, siWriteValue);
				case LorledorStarModbusMsgCommandID.SetInitialDelayLow:
					return new Modbus.DriverMsgCommandModbusWriteReg(this.m_iDriverID, null, this.m_siDeviceAddress, 40030, siWriteValue);

				case LorledorStarModbusMsgCommandID.SetHoldTimeHigh:
					return new Modbus.DriverMsgCommandModbusWriteReg(this.m_iDriverID, null, this.m_siDeviceAddress, 40031, siWriteValue);
				case LorledorStarModbusMsgCommandID.SetHoldTimeLow:
					return new Modbus.DriverMsgCommandModbusWriteReg(this.m_iDriverID, null, this.m_siDeviceAddress, 40032, siWriteValue);

				case LorledorStarModbusMsgCommandID.SetSampleTimeHigh:
					return new Modbus.DriverMsgCommandModbusWriteReg(this.m_iDriverID, null, this.m_siDeviceAddress, 40033, siWriteValue);
				case LorledorStarModbusMsgCommandID.SetSampleTimeLow:
					return new Modbus.DriverMsgCommandModbusWriteReg(this.m_iDriverID, null, this.m_siDeviceAddress, 40034, siWriteValue);

				case LorledorStarModbusMsgCommandID.SetLocationName:
					return new Modbus.DriverMsgCommandModbusWriteReg(this.m_iDriverID, null, this.m_siDeviceAddress, 40200, 0);
				case LorledorStarModbusMsgCommandID.SetLocationNumber:
					return new Modbus.DriverMsgCommandModbusWriteReg(this.m_iDriverID, null, this.m_siDeviceAddress, 40026, siWriteValue);

				case LorledorStarModbusMsgCommandID.SetDataIndex:
					return new Modbus.DriverMsgCommandModbusWriteReg(this.m_iDriverID, null, this.m_siDeviceAddress, 40025, siWriteValue);

				case LorledorStarModbusMsgCommandID.SetManifoldSequence:
					// Writes only the first sequence position, at 46001; GetManifoldSequence reads
					// 125 registers from the same start.
					return new Modbus.DriverMsgCommandModbusWriteReg(this.m_iDriverID, null, this.m_siDeviceAddress, 46001, siWriteValue);

				case LorledorStarModbusMsgCommandID.SetNumberOfCyclesRAC:
					return new Modbus.DriverMsgCommandModbusWriteReg(this.m_iDriverID, null, this.m_siDeviceAddress, 40053, siWriteValue);


				default:
					// IDs that take no value fall through to the plain overload, which ignores
					// siWriteValue and returns null for unknown IDs.
					return BuildMessage(iCommandID);
			}
		}

		public Modbus.DriverMsgCommandModbus BuildMessage(LorledorStarModbusMsgCommandID iCommandID, Boolean bWriteValue)
		{
			switch (iCommandID)
			{
				case LorledorStarModbusMsgCommandID.SetRelay1:
					// Relays 1–4 are coils 1–4, each written as a single bit.
					return new Modbus.DriverMsgCommandModbusWriteBit(this.m_iDriverID, null, this.m_siDeviceAddress, 1, bWriteValue);
				case LorledorStarModbusMsgCommandID.SetRelay2:
					return new Modbus.DriverMsgCommandModbusWriteBit(this.m_iDriverID, null, this.m_siDeviceAddress, 2, bWriteValue);
				case LorledorStarModbusMsgCommandID.SetRelay3:
					return new Modbus.DriverMsgCommandModbusWriteBit(this.m_iDriverID, null, this.m_siDeviceAddress, 3, bWriteValue);
				case LorledorStarModbusMsgCommandID.SetRelay4:
					return new Modbus.DriverMsgCommandModbusWriteBit(this.m_iDriverID, null, this.m_siDeviceAddress, 4, bWriteValue);

				default:
					// Any other ID is retried as a register write of 1 or 0; e.g.
					// SetLocationNumber with true writes 1 to 40026. From there the call may fall
					// through again to the plain overload.
					return BuildMessage(iCommandID, (Int16)DortaTra.Core.Eval.IIf(bWriteValue, 1, 0));
			}
		}
	}
}
