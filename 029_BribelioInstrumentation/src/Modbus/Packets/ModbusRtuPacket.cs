using System;
using System.Collections.Generic;
using Bribelio.Core;

namespace Bribelio.Instrumentation.Modbus.Packets
{
	/// <summary>
	/// Transport packet for Modbus RTU, framed as binary (address, message, CRC). The CRC-16 is
	/// sent low byte first; a frame has no start or end marker, only silence around it.
	/// </summary>
	public sealed class ModbusRtuPacket : ModbusTransportPacket
	{
		private ushort m_crc;

		/// <summary>
		/// Private so instances come only from the From factories, which validate the address and
		/// compute or check the CRC.
		/// </summary>
		private ModbusRtuPacket(int slaveAddress, ModbusMessagePacket message, ushort crc, ImmutableByteBuffer binary)
			: base(slaveAddress, message, binary)
		{
			m_crc = crc;
		}

		public override ModbusProtocol Protocol
		{
			get { return ModbusProtocol.Rtu; }
		}

		public ushort Crc
		{
			get { return m_crc; }
		}

		public static ModbusRtuPacket From(int slaveAddress, ModbusMessagePacket message)
		{
			if (message == null)
				throw new ArgumentNullException("message");
			if ((message.IsRequest && ModbusSlaveAddress.IsInvalidRequestValue(slaveAddress))
				|| (message.IsResponse && ModbusSlaveAddress.IsInvalidResponseValue(slaveAddress)))
				throw new ArgumentOutOfRangeException("slaveAddress");

			ByteBuffer buffer = new ByteBuffer();
			buffer.Append((byte)slaveAddress);
			buffer.Append(message.ToBinary());

			ushort crc = CalculateCrcFrom(buffer, 0, buffer.ByteCount);
			buffer.Append((byte)(crc & 0xFF));
			buffer.Append((byte)(crc >> 8));

			return new ModbusRtuPacket(slaveAddress, message, crc, new ImmutableByteBuffer(buffer));
		}

		public static ReceiveModbusPacketResult<ModbusRtuPacket> FromRequest(IEnumerable<byte> binary)
		{
			return From(false, new ImmutableByteBuffer(binary));
		}

		public static ReceiveModbusPacketResult<ModbusRtuPacket> FromResponse(IEnumerable<byte> binary)
		{
			return From(true, new ImmutableByteBuffer(binary));
		}

		/// <summary>
		/// Takes all of <paramref name="binary"/> as one frame. Returns Incomplete below the
		/// 4-byte minimum (address, function code, CRC) and Corrupted on a CRC mismatch.
		/// </summary>
		private static ReceiveModbusPacketResult<ModbusRtuPacket> From(bool isResponse, ImmutableByteBuffer binary)
		{
			if (binary == null)
				throw new ArgumentNullException("binary");

			if (binary.ByteCount < 4)
				return new ReceiveModbusPacketResult<ModbusRtuPacket>(binary, PacketError.Incomplete, Strings.ReceivedModbusPacketIsIncomplete);

			int crcIndex = binary.ByteCount - 2;
			ushort receivedCrc = (ushort)(binary[crcIndex] | (binary[crcIndex + 1] << 8));
			if (receivedCrc != CalculateCrcFrom(binary, 0, crcIndex))
				return new ReceiveModbusPacketResult<ModbusRtuPacket>(binary, PacketError.Corrupted, Strings.ReceivedModbusPacketIsCorrupted);

			int slaveAddress = binary[0];

			ReceiveModbusPacketResult receiveMessageResult;
			if (isResponse)
				receiveMessageResult = GetResponseMessageFrom(binary, 1, crcIndex - 1);
			else
				receiveMessageResult = GetRequestMessageFrom(binary, 1, crcIndex - 1);

			if (receiveMessageResult.HasFailed)
				return new ReceiveModbusPacketResult<ModbusRtuPacket>(binary, receiveMessageResult.Error, receiveMessageResult.Message);

			ModbusRtuPacket packet = new ModbusRtuPacket(slaveAddress, (ModbusMessagePacket)receiveMessageResult.Packet, receivedCrc, binary);
			return new ReceiveModbusPacketResult<ModbusRtuPacket>(packet);
		}

		/// <summary>
		/// CRC-16 as Modbus defines it: start at 0xFFFF, reflected polynomial 0xA001.
		/// </summary>
		private static ushort CalculateCrcFrom(BaseByteBuffer binary, int startIndex, int count)
		{
			ushort crc = 0xFFFF;
			for (int i = startIndex; i < startIndex + count; i++)
			{
				crc ^= binary[i];
				for (int bit = 0; bit < 8; bit++)
				{
					if ((crc & 0x0001) != 0)
						crc = (ushort)((crc >> 1) ^ 0xA001);
					else
						crc >>= 1;
				}
			}
			return crc;
		}
	}
}
