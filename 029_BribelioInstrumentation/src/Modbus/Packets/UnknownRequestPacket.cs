#region Using Directives

using System;
using System.Collections.Generic;

using Bribelio.Core;
using Bribelio.Core.Resources;

#endregion

namespace Bribelio.Instrumentation.Modbus.Packets
{
	/// <summary>
	/// Request packet holding a function code byte followed by raw data bytes that are not
	/// interpreted.
	/// </summary>
	public sealed class UnknownRequestPacket : ModbusRequestMessagePacket
	{
		#region Constructors

		private UnknownRequestPacket(ModbusFunctionCode functionCode, ImmutableByteBuffer binary)
			: base(functionCode, binary)
		{
			// initialization is done by base class
		}

		#endregion

		/// <summary>
		/// Creates a packet from an unknown <see cref="ModbusFunctionCode" />
		/// and binary content.
		/// </summary>
		public static UnknownRequestPacket From(ModbusFunctionCode functionCode, IEnumerable<byte> data)
		{
			// create immutable buffer from: [
			//   functionCode bytes
			//   data bytes (optional)
			// ]
			ImmutableByteBuffer binary;
			{
				ByteBufferWriter writer = new ByteBufferWriter(new ByteBuffer());

				// The function code byte goes first, with bit 7 if set; null data yields a
				// one-byte packet.
				writer.Write(functionCode.NumericValue);
				if (data != null)
				{
					writer.Write(data);
				}

				binary = new ImmutableByteBuffer(writer.Buffer);
			}

			// create packet from function code and binary
			return new UnknownRequestPacket(functionCode, binary);
		}

		/// <summary>
		/// Creates a Modbus packet from a binary buffer.
		/// </summary>
		public static ReceiveModbusPacketResult<UnknownRequestPacket> From(ImmutableByteBuffer binary)
		{
			// check for argument null
			if (binary == null)
			{
				throw new ArgumentNullException("binary");
			}

			// expect at least one byte (the function code byte)
			if (binary.ByteCount < 1)
			{
				// Empty input is reported through the result rather than thrown; only null throws.
				return new ReceiveModbusPacketResult<UnknownRequestPacket>(
					binary,
					PacketError.Incomplete,
					Strings.ReceivedModbusPacketIsIncomplete);
			}

			// get the function code from the first byte
			ModbusFunctionCode functionCode = ModbusFunctionCode.From(binary[0]);

			// ignore any packet with an exception code
			if (functionCode.HasExceptionFlag)
			{
				return new ReceiveModbusPacketResult<UnknownRequestPacket>(
					binary,
					PacketError.Invalid,
					Strings.ReceivedModbusPacketIsInvalid);
			}

			// create the packet
			UnknownRequestPacket packet = new UnknownRequestPacket(functionCode, binary);
			// Standard and non-standard codes alike produce a packet here; the bytes after the
			// first are not checked.
			return new ReceiveModbusPacketResult<UnknownRequestPacket>(packet);
		}
	}
}
