using System;
using System.Collections.Generic;
using System.Collections.ObjectModel;
using System.Diagnostics.CodeAnalysis;
using Bribelio.Core;

namespace Bribelio.Instrumentation.Modbus.Packets
{
	/// <summary>
	/// Transport packet for Modbus ASCII, framed as ':' + hex text of (address, message, LRC) +
	/// "\r\n". The LRC is computed over the binary bytes before hex encoding.
	/// </summary>
	public sealed class ModbusAsciiPacket : ModbusTransportPacket
	{
		private byte m_lrc;
		
		public static readonly byte StartByte = 0x3a; // 0x3a <ascii char> = ':'
		[SuppressMessage("Microsoft.Security", "CA2104:DoNotDeclareReadOnlyMutableReferenceTypes")]
		public static readonly ReadOnlyCollection<byte> EndBytes = new ReadOnlyCollection<byte>(new byte[] { 0x0d, 0x0a }); // <carriage return><line feed> = "\r\n"

		/// <summary>
		/// Private so instances come only from the From factories, which validate the address and
		/// compute or check the LRC.
		/// </summary>
		private ModbusAsciiPacket(int slaveAddress, ModbusMessagePacket message, byte lrc, ImmutableByteBuffer binary)
			: base(slaveAddress, message, binary)
		{
			m_lrc = lrc;
		}

		public override string ToString()
		{
			// The binary is already the ASCII frame, so it reads back as the ':...\r\n' text.
			return ToBinary().ToAsciiString();
		}

		public override ModbusProtocol Protocol
		{
			get { return ModbusProtocol.Ascii; }
		}

		public byte Lrc
		{
			get { return m_lrc; }
		}

		public static ModbusAsciiPacket From(int slaveAddress, ModbusMessagePacket message)
		{
			if (message == null)
				throw new ArgumentNullException("message");
			// A request and a response have separate valid address ranges, chosen by which kind
			// the message is.
			if ((message.IsRequest && ModbusSlaveAddress.IsInvalidRequestValue(slaveAddress))
				|| (message.IsResponse && ModbusSlaveAddress.IsInvalidResponseValue(slaveAddress)))
				throw new ArgumentOutOfRangeException("slaveAddress");

			// Notice the main difference type with RTU packets
			ByteBuffer hexBuffer = new ByteBuffer();
			hexBuffer.Append((byte)slaveAddress);
			hexBuffer.Append(message.ToBinary());
			
			// The LRC covers the address and message bytes, and it must be computed before the LRC
			// byte itself is appended.
			byte lrc = CalculateLrcFrom(hexBuffer, 0, hexBuffer.ByteCount);
			hexBuffer.Append(lrc);

			// Hex encoding doubles every byte, so the 1-byte LRC becomes 2 characters in the
			// frame.
			string hex = hexBuffer.ToHexadecimalString();
			hexBuffer = new ByteBuffer();
			hexBuffer.Append(StartByte);
			hexBuffer.Append(AsciiCode.ValuesFrom(hex));
			hexBuffer.Append(EndBytes);
			ImmutableByteBuffer immutableBuffer = new ImmutableByteBuffer(hexBuffer);

			return new ModbusAsciiPacket(slaveAddress, message, lrc, immutableBuffer);
		}

		public static ReceiveModbusPacketResult<ModbusAsciiPacket> FromRequest(string text)
		{
			return ModbusAsciiPacket.FromRequest(ByteBuffer.FromAscii(text));
		}

		public static ReceiveModbusPacketResult<ModbusAsciiPacket> FromRequest(IEnumerable<byte> binary)
		{
			return ModbusAsciiPacket.FromRequest(new ImmutableByteBuffer(binary));
		}
		
		public static ReceiveModbusPacketResult<ModbusAsciiPacket> FromRequest(ImmutableByteBuffer binary)
		{
			bool isResponse = false;
			return From(isResponse, binary);
		}

		public static ReceiveModbusPacketResult<ModbusAsciiPacket> FromResponse(string text)
		{
			return ModbusAsciiPacket.FromResponse(ByteBuffer.FromAscii(text));
		}

		public static ReceiveModbusPacketResult<ModbusAsciiPacket> FromResponse(IEnumerable<byte> binary)
		{
			return ModbusAsciiPacket.FromResponse(new ImmutableByteBuffer(binary));
		}
		
		public static ReceiveModbusPacketResult<ModbusAsciiPacket> FromResponse(ImmutableByteBuffer binary)
		{
			bool isResponse = true;
			return From(isResponse, binary);
		}

		/// <summary>
		/// Parses only the first frame, from the first ':' to the first "\r\n". Returns Invalid
		/// with no ':', Incomplete with no terminator, and Corrupted on an LRC mismatch.
		/// </summary>
		private static ReceiveModbusPacketResult<ModbusAsciiPacket> From(bool isResponse, ImmutableByteBuffer binary)
		{
			if (binary == null)
				throw new ArgumentNullException("binary");

			// Find the first start byte
			int startIndex = binary.IndexOf(StartByte);
			if (startIndex < 0)
				return new ReceiveModbusPacketResult<ModbusAsciiPacket>(binary, PacketError.Invalid, Strings.ReceivedModbusPacketIsInvalid);

			// Find the first end bytes
			int endIndex = new ImmutableByteBuffer(binary, startIndex, binary.ByteCount - startIndex).IndexOfSeries(EndBytes);
			if (endIndex < 0)
				return new ReceiveModbusPacketResult<ModbusAsciiPacket>(binary, PacketError.Incomplete, Strings.ReceivedModbusPacketIsIncomplete);
			endIndex += startIndex;
			// IndexOfSeries gives the index of '\r', so this moves endIndex onto '\n' and the
			// frame length then counts both end bytes.
			endIndex += EndBytes.Count - 1;

			// Isolate the packet
			int count = endIndex - startIndex + 1;
			// Trims leading noise and trailing bytes so the stored binary holds exactly one frame.
			if (startIndex > 0 || count < binary.ByteCount)
			{
				binary = new ImmutableByteBuffer(binary, startIndex, count);
				startIndex = 0;
				endIndex = count - 1;
			}
			
			// Notice the main difference type with RTU packets
			string hex = AsciiCode.StringFrom(binary.ToByteArray(), startIndex + 1, count - 3);
			ImmutableByteBuffer hexBinary = new ImmutableByteBuffer(ByteBuffer.FromHexadecimal(hex));
			ByteBufferReader reader = new ByteBufferReader(hexBinary);

			// Read the node address byte
			int slaveAddress = reader.ReadByte();

			// Create the message packet from the middle of the packet
			ReceiveModbusPacketResult receiveMessageResult;
			// The last byte of hexBinary is the LRC, which is kept out of the range given to the
			// message parser.
			if (isResponse)
				receiveMessageResult = GetResponseMessageFrom(hexBinary, reader.Position, hexBinary.ByteCount - 2);
			else
				receiveMessageResult = GetRequestMessageFrom(hexBinary, reader.Position, hexBinary.ByteCount - 2);
			
			if (receiveMessageResult.HasFailed)
				return new ReceiveModbusPacketResult<ModbusAsciiPacket>(binary, receiveMessageResult.Error, receiveMessageResult.Message);

			// Push the reader to the end of the packet
			reader.Position += receiveMessageResult.Packet.ToBinary().ByteCount;

			// Get the received LRC byte
			byte receivedLrc = reader.ReadByte();
			
			// Check the LRC
			byte calculatedLrc = CalculateLrcFrom(hexBinary, 0, hexBinary.ByteCount - 1); // Zero is the first index, the second parameter is the length, don't include the last byte (LRC)
			if (receivedLrc != calculatedLrc)
				return new ReceiveModbusPacketResult<ModbusAsciiPacket>(binary, PacketError.Corrupted, Strings.ReceivedModbusPacketIsCorrupted);

			// Create a packet object
			ModbusAsciiPacket packet = new ModbusAsciiPacket(slaveAddress, (ModbusMessagePacket)receiveMessageResult.Packet, receivedLrc, binary);
			return new ReceiveModbusPacketResult<ModbusAsciiPacket>(packet);
		}

		// http://www.easymodbustcp.com/en/modbus-ascii-description/
		private static byte CalculateLrcFrom(IEnumerable<byte> binary, int startIndex, int count)
		{
			if (binary == null)
				throw new ArgumentNullException("binary");
			if (startIndex < 0)
				throw new ArgumentOutOfRangeException("startIndex");

			byte lrc = 0;
			if (count > 0)
			{
				int index = 0;
				int endIndex = startIndex + (count - 1);
				foreach (byte data in binary)
				{
					// The input is only an IEnumerable, so the range is found by counting
					// elements.
					if (index > endIndex)
						break; // We don't want to keep calculating

					if (index >= startIndex)
						lrc += data;

					index++;
				}
			}
			
			// Unlike the RTU protocol, the LRC is the twos-component of the sum of all the bytes in the packet.
			// To calculate the two complement.  1) Invert all the bits, 2) Add one.
			lrc = (byte)(~lrc & 0xFF); // It is C# remarkably annoying that you can't use the not (~) operator with a byte without explicitly converting it to an integer, and then back to a byte.  Therefore the argument: & 0xff
			// Byte addition wraps, so a sum of 0 gives 0xFF + 1 = 0x00.
			lrc += 1;

			return lrc;
		} // End of the CalculateLrcFrom method
	} // End of the ModbusAsciiPacket class
} // End of the Bribelio.Instrumentation.Modbus.Packets namespace
