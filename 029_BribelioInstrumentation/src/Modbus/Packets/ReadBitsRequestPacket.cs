/*
 * Builds and parses the 5-byte Read Coils / Read Discrete Inputs request: a function code, a
 * zero-based start address and a bit count. The table decides the function code when building, and
 * the function code decides the table when parsing. A parse reports a bad length or bad field
 * through a ReceiveModbusPacketResult error, not by throwing.
 */
#region Using Directives

using System;

using Bribelio.Core;
using Bribelio.Core.Collections;

#endregion

namespace Bribelio.Instrumentation.Modbus.Packets
{
	public sealed class ReadBitsRequestPacket : ModbusRequestMessagePacket
	{
		public const int ByteLength = 5;
		/// <summary>
		/// Caps the bit count for a single request, checked both when building and when parsing.
		/// </summary>
		public const int MaxBits = 2000;

		private ModbusDataAddress m_startingAddress;
		private int m_bitCount;

		private ReadBitsRequestPacket(ModbusFunctionCode functionCode, ModbusDataAddress startingAddress, int bitCount, ImmutableByteBuffer binary)
			: base(functionCode, binary)
		{
			m_startingAddress = startingAddress;
			m_bitCount = bitCount;
		}

		public ModbusDataAddress StartingAddress
		{
			get { return m_startingAddress; }
		}

		public int BitCount
		{
			get { return m_bitCount; }
		}

		public ReadBitsResponsePacket ToResponse(ImmutableCollection<bool> bits)
		{
			return ReadBitsResponsePacket.From(m_startingAddress, bits);
		}

		public static ReadBitsRequestPacket From(ModbusDataAddress startingAddress, int bitCount)
		{
			// Only the two bit tables can be read; register tables are rejected before any bytes
			// are written.
			if (startingAddress.Table != ModbusDataTableType.Coils && startingAddress.Table != ModbusDataTableType.DiscreteInputs)
			{ throw new ArgumentException(string.Format(ResourceServices.InvariantCulture, "The ReadBitsRequestPacket class cannot read from the '{0}' table. It can only read from Coils and Discrete Inputs.", startingAddress.Table.ToString(ResourceServices.InvariantCulture)), "startingAddress"); }
			if (bitCount < 1 || bitCount > MaxBits)
			{ throw new ArgumentOutOfRangeException("bitCount"); }

			// Coils map to ReadCoils and anything else that passed the check above maps to
			// ReadDiscreteInputs.
			var functionCode = (startingAddress.Table == ModbusDataTableType.Coils ? ModbusFunctionCode.ReadCoils : ModbusFunctionCode.ReadDiscreteInputs);
			var bufferWriter = new ByteBufferWriter(new ByteBuffer());
			bufferWriter.SwapWrittenBytes = true;

			bufferWriter.Write(functionCode.NumericValue);
			// The zero-based address is cast to short for the writer, so addresses above 32767
			// keep their bit pattern; the parser reverses this with a ushort cast.
			bufferWriter.Write((short)startingAddress.ZeroBasedAddress);
			bufferWriter.Write((short)bitCount);

			var binary = new ImmutableByteBuffer(bufferWriter.Buffer);

			return new ReadBitsRequestPacket(functionCode, startingAddress, bitCount, binary);
		}

		public static ReceiveModbusPacketResult<ReadBitsRequestPacket> From(ImmutableByteBuffer binary)
		{
			if (binary == null)
			{ throw new ArgumentNullException("binary"); }

			var reader = new ByteBufferReader(binary);
			// Byte swapping matches the SwapWrittenBytes setting used when building, so both
			// 16-bit fields read back as they were written.
			reader.SwapReadBytes = true;

			//	function code:   1 byte
			//  address:         2 bytes
			//  bit count:       2 bytes
			//  ---------------------
			//  length =         5 bytes
			//
			if (binary.ByteCount < ByteLength)
			{ return new ReceiveModbusPacketResult<ReadBitsRequestPacket>(binary, PacketError.Incomplete, Strings.ReceivedModbusPacketIsIncomplete); }
			// Too few bytes is Incomplete, which leaves room for more to arrive, whereas too many
			// is Invalid, since the length is fixed.
			if (binary.ByteCount > ByteLength)
			{ return new ReceiveModbusPacketResult<ReadBitsRequestPacket>(binary, PacketError.Invalid, Strings.ReceivedModbusPacketIsTooLong); }

			//	function code:   1 byte
			//
			var functionCode = ModbusFunctionCode.From(reader.ReadByte());
			// Rejects exception responses and any other function, because only these two codes
			// carry this layout.
			if (functionCode.HasExceptionFlag || (functionCode != ModbusFunctionCode.ReadCoils && functionCode != ModbusFunctionCode.ReadDiscreteInputs))
			{ return new ReceiveModbusPacketResult<ReadBitsRequestPacket>(binary, PacketError.Invalid, Strings.ReceivedModbusPacketIsInvalid); }

			//  reference:       2 bytes
			//
			var reference = ModbusDataAddress.FromZeroBasedAddress(functionCode.DataTableSupported, (ushort)reader.ReadInt16());

			//  bit count:       2 bytes
			//
			var bitCount = reader.ReadInt16();
			// The count is read as a signed short, so a raw 0xFFFF becomes -1 and fails this check
			// along with 0 and anything over 2000.
			if (bitCount < 1 || bitCount > MaxBits)
			{ return new ReceiveModbusPacketResult<ReadBitsRequestPacket>(binary, PacketError.Invalid, Strings.ReceivedModbusPacketIsInvalid); }

			var packet = new ReadBitsRequestPacket(functionCode, reference, bitCount, binary);

			return new ReceiveModbusPacketResult<ReadBitsRequestPacket>(packet);
		}
	}
}
