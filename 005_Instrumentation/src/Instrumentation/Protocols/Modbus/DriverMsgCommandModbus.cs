using System;
using DortaTra.Core;
using DortaTra.DataStructures.Instrumentation.Drivers;

namespace Instrumentation.Protocols.Modbus
{
	/// <summary>
	/// This abstract class specifies requirements for Modbus command messages to be handled by Modbus drivers.
	/// </summary>
	public abstract class DriverMsgCommandModbus : DriverMsgCommand
	{
		/// <summary>
		/// Short holds the full 0..255 range checked by IsValid, so any byte-sized address fits
		/// without overflow.
		/// </summary>
		public readonly short DeviceAddress;
		/// <summary>
		/// PLC-style address (e.g. 40001 for the first holding register), not a zero-based offset;
		/// subclasses check which bank it falls in.
		/// </summary>
		public readonly int DataAddress;

		//
		// Constructor
		//
		public DriverMsgCommandModbus(int iDriverID, Object objTag, short siDevAddress, int iDataAddress)
			: base(iDriverID, objTag)
		{
			// Values are stored unchecked; callers must call IsValid before sending.
			this.DeviceAddress = siDevAddress;
			this.DataAddress = iDataAddress;
		}

		//
		// Implementation
		//
		public virtual bool IsValid()
		{
			//
			// Validate device address.
			//
			if (this.DeviceAddress < ModbusConstants.MinDeviceAddress || this.DeviceAddress > ModbusConstants.MaxDeviceAddress)
				return false;

			// Broadcast (0) passes here; read subclasses reject it, since a read needs a single
			// replying slave.
			return true;
		}
	}




	/// <summary>
	/// This class specifies messages for reading register from a Modbus slave.
	/// </summary>
	public class DriverMsgCommandModbusReadRegs : DriverMsgCommandModbus
	{
		/// <summary>
		/// Number of registers to read, allowed 1..125 by IsValid.
		/// </summary>
		public readonly int ReadCount;

		//
		// Constructor
		//
		public DriverMsgCommandModbusReadRegs(int iDriverID, Object objTag, short siDevAddress, int iDataAddress, int iReadCount)
			: base(iDriverID, objTag, siDevAddress, iDataAddress)
		{
			this.ReadCount = iReadCount;
		}

		//
		// Implementation
		//
		public override bool IsValid()
		{
			//
			// Validate device address.
			//
			if (!base.IsValid())
			{
				return false;
			}
			// A broadcast read gets no reply, so address 0 is refused for reads.
			if (this.DeviceAddress == ModbusConstants.BroadcastAddress)
			{
				return false;
			}

			//
			// Validate address.
			//
			if (!(this.DataAddress >= ModbusConstants.MinRegisterHolding && this.DataAddress <= ModbusConstants.MaxRegisterHolding) &&
				!(this.DataAddress >= ModbusConstants.MinRegisterInput && this.DataAddress <= ModbusConstants.MaxRegisterInput))
			{
				return false;
			}

			//
			// Validate read count.
			//
			if (this.ReadCount < ModbusConstants.MinRegisterReadCount || this.ReadCount > ModbusConstants.MaxRegisterReadCount)
			{
				return false;
			}

			return true;
		}
	}




	/// <summary>
	/// This class specifies messages for writing a register to a Modbus slave.
	/// </summary>
	public class DriverMsgCommandModbusWriteReg : DriverMsgCommandModbus
	{
		/// <summary>
		/// Not readonly, so it can be changed after construction and before sending.
		/// </summary>
		public short WriteValue;

		//
		// Constructor
		//
		public DriverMsgCommandModbusWriteReg(int iDriverID, Object objTag, short siDevAddress, int iDataAddress, short siValue)
			: base(iDriverID, objTag, siDevAddress, iDataAddress)
		{
			// Unlike the data address, the value is not range-checked; any 16-bit value is sent as
			// is.
			this.WriteValue = siValue;
		}

		//
		// Implementation
		//
		public override bool IsValid()
		{
			//
			// Validate device address.
			//
			if (!base.IsValid())
			{
				return false;
			}

			//
			// Validate data address.  
			//	Only holding register is writeable
			//
			if (this.DataAddress < ModbusConstants.MinRegisterHolding || this.DataAddress > ModbusConstants.MaxRegisterHolding)
			{
				return false;
			}

			return true;
		}
	}




	/// <summary>
	/// This class specifies messages for writing registers to a Modbus slave.
	/// </summary>
	public class DriverMsgCommandModbusWriteRegs : DriverMsgCommandModbus
	{
		/// <summary>
		/// Holds a copy of the caller's array, or null when none was given; IsValid reports null as
		/// invalid.
		/// </summary>
		public short[] WriteValues;

		//
		// Constructor
		//
		public DriverMsgCommandModbusWriteRegs(int iDriverID, Object objTag, short siDevAddress, int iDataAddress, short[] siValues)
			: base(iDriverID, objTag, siDevAddress, iDataAddress)
		{
			if (siValues != null)
			{
				// Cloned so later edits to the caller's array do not change a queued message.
				this.WriteValues = (short[])siValues.Clone();
			}
		}

		//
		// Implementation
		//
		public override bool IsValid()
		{
			//
			// Validate device address.
			//
			if (!base.IsValid())
			{
				return false;
			}

			//
			// Validate data address.  
			//	Only holding register is writeable
			//
			if (this.DataAddress < ModbusConstants.MinRegisterHolding || this.DataAddress > ModbusConstants.MaxRegisterHolding)
			{
				return false;
			}

			//
			// Validate write data.
			//
			if (this.WriteValues == null)
			{
				return false;
			}

			//
			// Validate write count.
			//
			if (this.WriteValues.Length < ModbusConstants.MinRegisterWriteCount || this.WriteValues.Length > ModbusConstants.MaxRegisterWriteCount)
			{
				return false;
			}

			return true;
		}
	}




	/// <summary>
	/// This class specifies messages for reading bits from a Modbus slave.
	/// </summary>
	public class DriverMsgCommandModbusReadBits : DriverMsgCommandModbus
	{
		/// <summary>
		/// Number of bits to read, allowed 1..2000 by IsValid.
		/// </summary>
		public readonly int ReadCount;

		//
		// Constructor
		//
		public DriverMsgCommandModbusReadBits(int iDriverID, Object objTag, short siDevAddress, int iDataAddress, int iReadCount)
			: base(iDriverID, objTag, siDevAddress, iDataAddress)
		{
			this.ReadCount = iReadCount;
		}


		//
		// Implementation
		//
		public override bool IsValid()
		{
			//
			// Validate device address.
			//
			if (!base.IsValid())
			{
				return false;
			}
			if (this.DeviceAddress == ModbusConstants.BroadcastAddress)
			{
				return false;
			}

			//
			// Validate address.
			//
			if (!(this.DataAddress >= ModbusConstants.MinBitCoil && this.DataAddress <= ModbusConstants.MaxBitCoil) &&
				!(this.DataAddress >= ModbusConstants.MinBitInput && this.DataAddress <= ModbusConstants.MaxBitInput))
			{
				return false;
			}

			//
			// Validate read count.
			//
			if (this.ReadCount < ModbusConstants.MinBitReadCount || this.ReadCount > ModbusConstants.MaxBitReadCount)
			{
				return false;
			}

			return true;
		}
	}




	/// <summary>
	/// This class specifies messages for writing a coil to a Modbus slave.
	/// </summary>
	public class DriverMsgCommandModbusWriteBit : DriverMsgCommandModbus
	{
		public Boolean WriteValue;

		//
		// Constructor
		//
		public DriverMsgCommandModbusWriteBit(int iDriverID, Object objTag, short siDevAddress, int iDataAddress, Boolean bValue)
			: base(iDriverID, objTag, siDevAddress, iDataAddress)
		{
			this.WriteValue = bValue;
		}

		//
		// Implementation
		//
		public override bool IsValid()
		{
			//
			// Validate device address.
			//
			if (!base.IsValid())
			{
				return false;
			}

			//
			// Validate data address.  
			//  Only coil is writable.
			// 
			if (this.DataAddress < ModbusConstants.MinBitCoil || this.DataAddress > ModbusConstants.MaxBitCoil)
			{
				return false;
			}

			return true;
		}


	}




	/// <summary>
	/// This class specifies messages for writing coils to a Modbus slave.
	/// </summary>
	public class DriverMsgCommandModbusWriteBits : DriverMsgCommandModbus
	{
		public Boolean[] WriteValues;

		//
		// Constructor
		//
		public DriverMsgCommandModbusWriteBits(int iDriverID, Object objTag, short siDevAddress, int iDataAddress, Boolean[] bValues)
			: base(iDriverID, objTag, siDevAddress, iDataAddress)
		{
			if (bValues != null)
			{
				// Cloned so later edits to the caller's array do not change a queued message.
				this.WriteValues = (Boolean[])bValues.Clone();
			}
		}

		//
		// Implementation
		//
		public override bool IsValid()
		{
			//
			// Validate device address.
			//
			if (!base.IsValid())
			{
				return false;
			}

			//
			// Validate data address.  
			//  Only coil is writable.
			// 
			if (this.DataAddress < ModbusConstants.MinBitCoil || this.DataAddress > ModbusConstants.MaxBitCoil)
			{
				return false;
			}

			//
			// Validate write data.
			//
			if (this.WriteValues == null)
			{
				return false;
			}

			//
			// Validate write count.
			//
			if (this.WriteValues.Length < ModbusConstants.MinBitWriteCount || this.WriteValues.Length > ModbusConstants.MaxBitWriteCount)
			{
				return false;
			}

			return true;
		}
	}
}
