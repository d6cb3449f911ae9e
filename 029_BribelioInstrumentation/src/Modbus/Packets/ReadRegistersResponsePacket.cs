/*
 * Builds and parses a Read Holding Registers / Read Input Registers response: a function code, a
 * byte count, then two bytes per register. Building picks the function code from the address's
 * table and writes the values. Parsing checks the length against the byte count and reports short
 * input as Incomplete and wrong input as Invalid or TooLong.
 */
#region Using Directives

using System;
using System.Collections.Generic;

using Bribelio.Core;
using Bribelio.Core.Collections;

#endregion

namespace Bribelio.Instrumentation.Modbus.Packets
{
	public sealed class ReadRegistersResponsePacket : ModbusResponseMessagePacket
	{
		/// <summary>
		/// 125 registers fill 250 data bytes, which still fits the one-byte byte count field.
		/// </summary>
		public const int MaxRegisters = 125;

		private ImmutableCollection<short> m_registers;

		private ReadRegistersResponsePacket(ModbusFunctionCode functionCode, ImmutableCollection<short> registers, ImmutableByteBuffer binary)
			: base(functionCode, binary)
		{
			m_registers = registers;
		}

		public ImmutableCollection<short> Registers
		{
			get { return m_registers; }
		}

		public static int ExpectedByteLengthFor(int registerCount)
		{
			if (registerCount < 1 || registerCount > MaxRegisters)
			{ throw new ArgumentOutOfRangeException("registerCount"); }

			// For example, 3 registers need 1 + 1 + 6 = 8 bytes.
			return 1     // function code
				+ 1      // byte count
				+ registerCount * 2;
		}

		public static ReadRegistersResponsePacket From(ModbusDataAddress startingAddress, IEnumerable<short> registers)
		{
			return From(startingAddress, new ImmutableCollection<short>(registers));
		}

		public static ReadRegistersResponsePacket From(ModbusDataAddress startingAddress, ImmutableCollection<short> registers)
		{
			if (startingAddress.Table != ModbusDataTableType.HoldingRegisters && startingAddress.Table != ModbusDataTableType.InputRegisters)
			{ throw new ArgumentException("Argument must address a Holding Register or Input Register.", "startingAddress"); }
			if (registers == null)
			{ throw new ArgumentNullException("registers"); }
			if (registers.Count < 1)
			{ throw new ArgumentException("A MODBUS 'Read Registers' response must contain at least 1 register value.", "registers"); }
			if (registers.Count > MaxRegisters)
			{ throw new ArgumentException(string.Format(ResourceServices.InvariantCulture, "The MODBUS 'Read Registers' response cannot contain more than {0} registers.", MaxRegisters), "registers"); }

			var functionCode = (startingAddress.Table == ModbusDataTableType.HoldingRegisters ? ModbusFunctionCode.ReadHoldingRegisters : ModbusFunctionCode.ReadInputRegisters);
			var bufferWriter = new ByteBufferWriter(new ByteBuffer());
			bufferWriter.SwapWrittenBytes = true;

			bufferWriter.Write(functionCode.NumericValue);
			// The byte count is twice the register count; the 125 limit above keeps it within a
			// byte.
			bufferWriter.Write((byte)(registers.Count * 2));
			foreach (var register in registers)
			{ bufferWriter.Write(register); }

			var binary = new ImmutableByteBuffer(bufferWriter.Buffer);

			return new ReadRegistersResponsePacket(functionCode, registers, binary);
		}

		public static ReceiveModbusPacketResult<ReadRegistersResponsePacket> From(ImmutableByteBuffer binary)
		{
			if (binary == null)
			{ throw new ArgumentNullException("binary"); }

			var reader = new ByteBufferReader(binary);
			reader.SwapReadBytes = true;

			// The minimum valid packet is containing zero registers.
			//  function code:   1 byte
			//  byte count:      1 byte
			//  ---------------------
			//  length =         2 bytes
			//
			if (binary.ByteCount < 2)
			{ return new ReceiveModbusPacketResult<ReadRegistersResponsePacket>(binary, PacketError.Incomplete, Strings.ReceivedModbusPacketIsIncomplete); }

			//	function code:   1 byte
			//
			var functionCode = ModbusFunctionCode.From(reader.ReadByte());
			// Only the two register-reading functions are valid, and an exception flag makes the
			// packet invalid here.
			if (functionCode.HasExceptionFlag || (functionCode != ModbusFunctionCode.ReadHoldingRegisters && functionCode != ModbusFunctionCode.ReadInputRegisters))
			{ return new ReceiveModbusPacketResult<ReadRegistersResponsePacket>(binary, PacketError.Invalid, Strings.ReceivedModbusPacketIsInvalid); }

			//  byte count:      1 byte
			//
			var expectedByteCount = reader.ReadByte();
			if (expectedByteCount < 2)      // Must at least contain a single register with a length of 2 bytes.
			{ return new ReceiveModbusPacketResult<ReadRegistersResponsePacket>(binary, PacketError.Invalid, Strings.ReceivedModbusPacketIsInvalid); }
			if (expectedByteCount % 2 == 1) // length must be multiple of 2 because each register is 2 bytes long.
			{ return new ReceiveModbusPacketResult<ReadRegistersResponsePacket>(binary, PacketError.Invalid, Strings.ReceivedModbusPacketIsInvalid); }
			// Fewer data bytes than announced means Incomplete. With a byte count of 4 and only 3
			// bytes following, more may still arrive.
			if (expectedByteCount > reader.BytesRemaining)
			{ return new ReceiveModbusPacketResult<ReadRegistersResponsePacket>(binary, PacketError.Incomplete, Strings.ReceivedModbusPacketIsIncomplete); }
			// More data bytes than announced is TooLong. With a byte count of 4 and exactly 4
			// bytes following, two registers are read.
			if (expectedByteCount < reader.BytesRemaining)
			{ return new ReceiveModbusPacketResult<ReadRegistersResponsePacket>(binary, PacketError.Invalid, Strings.ReceivedModbusPacketIsTooLong); }

			//  registers:       N bytes (N = byte count)
			//
			var registers = new ImmutableCollection<short>(reader.ReadInt16Range(expectedByteCount / 2));

			var packet = new ReadRegistersResponsePacket(functionCode, registers, binary);

			return new ReceiveModbusPacketResult<ReadRegistersResponsePacket>(packet);
		}
	}
}
