/*
 * Defines Modbus limits and converts between zero-based addresses and one-based PLC addresses,
 * where the address range selects the bank: coils 1–9999, bit inputs 10001–19999, input registers
 * 30001–39999 and holding registers 40001–49999. The conversions return -1 for any address outside
 * its bank, and GetPlcAddressBank returns ModbusBank.None for the gaps.
 */
using System;


namespace Instrumentation.Protocols.Modbus
{
	/// <summary>
	/// Class containing constants related to the Modbus protocol.
	/// </summary>
	public class ModbusConstants
	{
		/// <summary>
		/// Equal to MinDeviceAddress, so the base device check accepts broadcast; the read-message
		/// classes reject it separately.
		/// </summary>
		public const Int16 BroadcastAddress = 0;
		public const Int16 MinDeviceAddress = 0;
		public const Int16 MaxDeviceAddress = 255;

		public const Int32 MinBitCoil = 1;
		public const Int32 MaxBitCoil = 9999;
		public const Int32 MinBitInput = 10001;
		public const Int32 MaxBitInput = 19999;
		public const Int32 MinRegisterInput = 30001;
		public const Int32 MaxRegisterInput = 39999;
		public const Int32 MinRegisterHolding = 40001;
		public const Int32 MaxRegisterHolding = 49999;

		public const Int32 MinBitReadCount = 1;
		public const Int32 MaxBitReadCount = 2000;
		public const Int32 MinBitWriteCount = 1;
		public const Int32 MaxBitWriteCount = 800;
		public const Int32 MinRegisterReadCount = 1;
		public const Int32 MaxRegisterReadCount = 125;
		public const Int32 MinRegisterWriteCount = 1;
		public const Int32 MaxRegisterWriteCount = 100;

		//
		// Constructor
		//
		private ModbusConstants()
		{
		}
	}




	/// <summary>
	///  Utility class to convert among Modbus data addresses, bank and codes.
	/// </summary>
	public class ModbusConvert
	{
		//
		// Constructor
		//
		private ModbusConvert()
		{
		}

		//
		// Implementation
		//
		public static int ZeroBasedAddressToPlcAddress(int iAddress, ModbusBank iBank)
		{
			int iPlcAddress = 0;
			switch (iBank)
			{
				case ModbusBank.BitInput:
					// Example: zero-based 5 in RegisterHolding gives 40006.
					iPlcAddress = iAddress + 10001;
					break;

				case ModbusBank.BitCoil:
					iPlcAddress = iAddress + 1;
					break;

				case ModbusBank.RegisterInput:
					iPlcAddress = iAddress + 30001;
					break;

				case ModbusBank.RegisterHolding:
					iPlcAddress = iAddress + 40001;
					break;
			}

			// Catches negative inputs and any bank with no case, such as ModbusBank.None, which
			// leave a result of 0 or less; e.g. -1 in BitCoil gives 0.
			if (iPlcAddress <= 0)
			{
				return -1;
			}

			// Verify that the specified PLC address is in the correct bank.
			if (ModbusConvert.GetPlcAddressBank(iPlcAddress) != iBank)
			{
				// Rejects results that spill out of their bank: 10000 in RegisterHolding gives
				// 50001, which is in no bank, and -5 in BitInput gives 9996, which is a coil.
				return -1;
			}

			return iPlcAddress;
		}


		public static int PlcAddressToZeroBasedAddress(int iAddress)
		{
			// Example: 40006 maps to 5 and 10001 to 0, while 0, 10000 and 50000 lie in no bank and
			// give -1.
			switch (ModbusConvert.GetPlcAddressBank(iAddress))
			{
				case ModbusBank.BitInput:
					return (iAddress - 10001);

				case ModbusBank.BitCoil:
					return (iAddress - 1);

				case ModbusBank.RegisterInput:
					return (iAddress - 30001);

				case ModbusBank.RegisterHolding:
					return (iAddress - 40001);

				default:
					return (-1);
			}
		}


		public static ModbusBank GetPlcAddressBank(int iAddress)
		{
			ModbusBank iBank;

			// The ranges do not overlap, so the test order does not change the result. 0, 10000,
			// 20000–30000, 40000, and 50000 upward all fall to None.
			if (iAddress >= ModbusConstants.MinBitInput && iAddress <= ModbusConstants.MaxBitInput)
			{
				iBank = ModbusBank.BitInput;
			}
			else if (iAddress >= ModbusConstants.MinBitCoil && iAddress <= ModbusConstants.MaxBitCoil)
			{
				iBank = ModbusBank.BitCoil;
			}
			else if (iAddress >= ModbusConstants.MinRegisterInput && iAddress <= ModbusConstants.MaxRegisterInput)
			{
				iBank = ModbusBank.RegisterInput;
			}
			else if (iAddress >= ModbusConstants.MinRegisterHolding && iAddress <= ModbusConstants.MaxRegisterHolding)
			{
				iBank = ModbusBank.RegisterHolding;
			}
			else
			{
				iBank = ModbusBank.None;
			}

			return iBank;
		}

	}
}
