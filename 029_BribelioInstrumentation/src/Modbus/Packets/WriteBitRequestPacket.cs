using System;
using Bribelio.Core;

namespace Bribelio.Instrumentation.Modbus.Packets
{
	/// <summary>
	/// Represents a request to write a discrete output to a remote modbus slave device.
	/// </summary>
	public sealed class WriteBitRequestPacket : ModbusRequestMessagePacket
	{
		/// <summary>
		/// The size of the request, in bytes.
		/// </summary>
		public const int ByteLength = 5;

		private ModbusDataAddress m_bitAddress;
		private bool m_valueToWrite;

		/// <summary>
		/// Initializes a new instance of the WriteBitRequestPacket class.
		/// </summary>
		/// <param name="bitAddress">The bit address to write.</param>
		/// <param name="valueToWrite">The value to write to the discrete output.</param>
		/// <param name="binary">The packet bytes.</param>
		private WriteBitRequestPacket(ModbusDataAddress bitAddress, bool valueToWrite, ImmutableByteBuffer binary)
			: base(ModbusFunctionCode.WriteSingleCoil, binary)
		{
			m_bitAddress = bitAddress;
			m_valueToWrite = valueToWrite;
		}

		/// <summary>
		/// Gets the bit address to be written. 
		/// </summary>
		public ModbusDataAddress BitAddress
		{
			get { return m_bitAddress; }
		}

		/// <summary>
		/// Gets the value to write to the discrete output.
		/// </summary>
		public bool ValueToWrite
		{
			get { return m_valueToWrite; }
		}

		/// <summary>
		/// Creates the expected response to this request.
		/// </summary>
		/// <returns>The expected MODBUS slave response.</returns>
		public WriteBitResponsePacket ToResponse()
		{
			// The echo matches the request field for field, so the expected response is built from
			// the same address and value.
			return WriteBitResponsePacket.From(m_bitAddress, m_valueToWrite);
		}

		/// <summary>
		/// Creates a new Modbus write bit request packet.
		/// </summary>
		/// <param name="bitAddress">The bit address to write.</param>
		/// <param name="valueToWrite">The value to write to the discrete output.</param>
		/// <returns>A new Modbus write bit request packet.</returns>
		/// <exception cref="ArgumentException">
		/// <paramref name="bitAddress"/> does not belong to the coil table.
		/// </exception>
		public static WriteBitRequestPacket From(ModbusDataAddress bitAddress, bool valueToWrite)
		{
			if (bitAddress.Table != ModbusDataTableType.Coils)
			{
				string message = "The MODBUS 'Write Single Coil' request cannot write to the '" + bitAddress.Table.ToString(ResourceServices.InvariantCulture) + "' table. It can only write to the '" + ModbusDataTableType.Coils.ToString(ResourceServices.InvariantCulture) + "' table.";
				throw new ArgumentException(message, "bitAddress");
			}

			//   Byte: 0: Function Code - MODBUS write bit operation.
			//   Byte: 1: Zero Based Bit Address - High Order Byte.
			//   Byte: 2: Zero Based Bit Address - Low Order Byte.
			//   Byte: 3: Value to Write - High Order Byte.
			//   Byte: 4: Value to Write - Low Order Byte.
			var binaryWriter = new ByteBufferWriter(new ByteBuffer());
			// Modbus puts 16-bit fields on the wire high byte first; the swap flag makes the
			// writer emit the address and value in that order.
			binaryWriter.SwapWrittenBytes = true;
			binaryWriter.Write(ModbusFunctionCode.WriteSingleCoil.NumericValue);
			// The zero-based address is truncated to 16 bits, so only addresses 0 to 65535 survive
			// the cast.
			binaryWriter.Write((short)bitAddress.ZeroBasedAddress);
			// Only 0xFF00 (on) and 0x0000 (off) are the coil values the Write Single Coil request
			// carries; the cast to short keeps 0xFF00 as its two raw bytes.
			binaryWriter.Write((short)(valueToWrite ? 0xFF00 : 0x0000));

			// Create the binary representation of the data
			var binary = new ImmutableByteBuffer(binaryWriter.Buffer);
			return new WriteBitRequestPacket(bitAddress, valueToWrite, binary);
		}

		/// <summary>
		/// Converts the given binary data to a new Modbus write bit request packet.
		/// </summary>
		/// <param name="binary">The binary packet data.</param>
		/// <returns>The processing result.</returns>
		/// <exception cref="ArgumentNullException"><paramref name="binary"/> is null.</exception>
		public static ReceiveModbusPacketResult<WriteBitRequestPacket> From(ImmutableByteBuffer binary)
		{
			// Binary data buffer cannot be null
			if ((object)binary == null)
			{
				throw new ArgumentNullException("binary");
			}

			var binaryReader = new ByteBufferReader(binary);
			// Must match the writer's swap in the other From so a round trip reads the same
			// address and value back.
			binaryReader.SwapReadBytes = true;

			// Send back incomplete result if binary is not complete
			if (binaryReader.BytesRemaining < ByteLength)
			{
				// Fewer than five bytes means the frame may still be arriving, so this is reported
				// as Incomplete rather than Invalid and the caller can wait for more.
				return new ReceiveModbusPacketResult<WriteBitRequestPacket>(binary, PacketError.Incomplete, Strings.ReceivedModbusPacketIsIncomplete);
			}

			// Send back error result if binary is too long
			if (binary.ByteCount > ByteLength)
			{
				// Anything past five bytes cannot belong to this request, so it is rejected
				// instead of being ignored.
				return new ReceiveModbusPacketResult<WriteBitRequestPacket>(binary, PacketError.Invalid, Strings.ReceivedModbusPacketIsTooLong);
			}

			// Read the MODBUS function code
			var functionCode = ModbusFunctionCode.From(binaryReader.ReadByte());

			// Send back error result if the MODBUS function code is not "Write Single Coil"
			if (functionCode.HasExceptionFlag || functionCode != ModbusFunctionCode.WriteSingleCoil)
			{
				// An exception response shares the function code but has the exception flag set,
				// so both tests are needed.
				return new ReceiveModbusPacketResult<WriteBitRequestPacket>(binary, PacketError.Invalid, Strings.ReceivedModbusPacketIsInvalid);
			}

			// Read the bit address
			var bitAddress = ModbusDataAddress.FromZeroBasedAddress(ModbusDataTableType.Coils, (ushort)binaryReader.ReadInt16());

			// Read the value to write
			bool valueToWrite = binaryReader.ReadInt16() != 0;

			var request = new WriteBitRequestPacket(bitAddress, valueToWrite, binary);
			return new ReceiveModbusPacketResult<WriteBitRequestPacket>(request);
		}
	}
}
