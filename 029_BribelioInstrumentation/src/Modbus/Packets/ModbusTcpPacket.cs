using System;
using System.Collections.Generic;
using Bribelio.Core;

namespace Bribelio.Instrumentation.Modbus.Packets
{
	/// <summary>
	/// Represents a MODBUS/TCP TCP Packet.
	/// </summary>
	public sealed class ModbusTcpPacket : ModbusTransportPacket
	{
		private short m_transactionId;
		private short m_protocolId;

		/// <summary>
		/// Initializes a new instance of the ModbusTcpPacket class.
		/// </summary>
		/// <param name="transactionId">The transaction identifier.</param>
		/// <param name="protocolId">The protocol identifier.</param>
		/// <param name="slaveAddress">The unique slave/unit address.</param>
		/// <param name="message">The MODBUS transaction content.</param>
		/// <param name="binary">The packet bytes.</param>
		private ModbusTcpPacket(short transactionId, short protocolId, int slaveAddress, ModbusMessagePacket message, ImmutableByteBuffer binary)
			: base(slaveAddress, message, binary)
		{
			m_transactionId = transactionId;
			m_protocolId = protocolId;
		}

		#region Properties

		/// <summary>
		/// Gets the MODBUS transport protocol of this packet.
		/// </summary>
		public override ModbusProtocol Protocol
		{
			get { return ModbusProtocol.Tcp; }
		}

		/// <summary>
		/// Gets the identification of a MODBUS request/response transaction, which is initialized by the client.
		/// </summary>
		public short TransactionId
		{
			get { return m_transactionId; }
		}

		/// <summary>
		/// Gets the '0 = MODBUS protocol'. Other codes are reserved.
		/// </summary>
		public short ProtocolId
		{
			get { return m_protocolId; }
		}

		#endregion

		#region Methods

		/// <summary>
		/// Creates a new MODBUS/TCP packet.
		/// </summary>
		/// <param name="transactionId">The transaction identifier nonce value.</param>
		/// <param name="protocolId">The protocol identifier value.</param>
		/// <param name="slaveAddress">The slave unit address.</param>
		/// <param name="message">The MODBUS message content.</param>
		/// <returns>The MODBUS/TCP packet.</returns>
		/// <exception cref="ArgumentNullException"><paramref name="message"/> is null.</exception>
		/// <exception cref="ArgumentOutOfRangeException"><paramref name="slaveAddress"/> is invalid.</exception>
		public static ModbusTcpPacket From(short transactionId, short protocolId, int slaveAddress, ModbusMessagePacket message)
		{
			if ((object)message == null)
			{
				throw new ArgumentNullException("message");
			}

			// Requests and responses accept different unit address ranges, so the check depends on
			// the message direction.
			if ((message.IsRequest && ModbusSlaveAddress.IsInvalidRequestValue(slaveAddress)) ||
				 (message.IsResponse && ModbusSlaveAddress.IsInvalidResponseValue(slaveAddress)))
			{
				throw new ArgumentOutOfRangeException("slaveAddress");
			}

			/*
			In Modbus-TCP, the Slave Address is supported using the Unit Identifier field. For
			Unit Identifier a value of ‘255’ or ‘0’ is redundant. Both values may be used to
			communicate directly to a Slave device attached to a Modbus-TCP network. In case
			of redundant Modbus-TCP networks it is expected that values of 1 To 254 are used.
			 */
			var binaryWriter = new ByteBufferWriter(new ByteBuffer());
			// The MBAP header fields are written high byte first, so byte reversal is on only
			// while the header is written.
			binaryWriter.ReverseWrittenBytes = true;
			binaryWriter.Write(transactionId);
			binaryWriter.Write(protocolId);
			// The length field counts the unit identifier byte plus the message, e.g. a five-byte
			// Write Single Coil gives 6.
			binaryWriter.Write((short)(message.ToBinary().ByteCount + 1));
			binaryWriter.Write((byte)slaveAddress);
			// The message buffer is already in wire order, so reversal must be off before it is
			// appended or it would be flipped.
			binaryWriter.ReverseWrittenBytes = false;
			binaryWriter.Write(message.ToBinary());
			// The stored binary is the seven-byte header followed by the message, e.g. 12 bytes
			// for a Write Single Coil request.
			return new ModbusTcpPacket(transactionId, protocolId, slaveAddress, message, new ImmutableByteBuffer(binaryWriter.Buffer));
		}

		/// <summary>
		/// Converts the given binary data to a Modbus TCP request packet.
		/// </summary>
		/// <param name="binary">The binary packet data.</param>
		/// <returns>The processing result.</returns>
		/// <exception cref="ArgumentNullException"><paramref name="binary"/> is null.</exception>
		public static ReceiveModbusPacketResult<ModbusTcpPacket> FromRequest(IEnumerable<byte> binary)
		{
			return FromRequest(new ImmutableByteBuffer(binary));
		}

		/// <summary>
		/// Converts the given binary data to a Modbus TCP request packet.
		/// </summary>
		/// <param name="binary">The binary packet data.</param>
		/// <returns>The processing result.</returns>
		/// <exception cref="ArgumentNullException"><paramref name="binary"/> is null.</exception>
		public static ReceiveModbusPacketResult<ModbusTcpPacket> FromRequest(ImmutableByteBuffer binary)
		{
			// 'False' denotes that we are en route to the slave
			bool isResponse = false;
			return From(isResponse, binary);
		}

		/// <summary>
		/// Converts the given binary data to a Modbus TCP response packet.
		/// </summary>
		/// <param name="binary">The binary packet data.</param>
		/// <returns>The processing result.</returns>
		/// <exception cref="ArgumentNullException"><paramref name="binary"/> is null.</exception>
		public static ReceiveModbusPacketResult<ModbusTcpPacket> FromResponse(IEnumerable<byte> binary)
		{
			return FromResponse(new ImmutableByteBuffer(binary));
		}

		/// <summary>
		/// Converts the given binary data to a Modbus TCP response packet.
		/// </summary>
		/// <param name="binary">The binary packet data.</param>
		/// <returns>The processing result.</returns>
		/// <exception cref="ArgumentNullException"><paramref name="binary"/> is null.</exception>
		public static ReceiveModbusPacketResult<ModbusTcpPacket> FromResponse(ImmutableByteBuffer binary)
		{
			// 'True' denotes that we are returning from the slave
			bool isResponse = true;
			return From(isResponse, binary);
		}

		private static ReceiveModbusPacketResult<ModbusTcpPacket> From(bool isResponse, ImmutableByteBuffer binary)
		{
			if ((object)binary == null)
			{
				throw new ArgumentNullException("binary");
			}

			// If this is a valid response, then it must be at least
			// seven bytes in size.
			var minimumByteCount = 2 + // Transaction ID
			2 + // Protocol ID
			2 + // Packet Length
			1; // Slave Unit Address

			// Fewer than seven bytes cannot hold the full header, so nothing is read until it has
			// arrived.
			if (binary.ByteCount < minimumByteCount)
			{
				return new ReceiveModbusPacketResult<ModbusTcpPacket>(binary, PacketError.Incomplete, Strings.ReceivedModbusPacketIsIncomplete);
			}

			// Read the transaction ID
			var binaryReader = new ByteBufferReader(binary);
			binaryReader.ReverseReadBytes = true;
			var transactionId = binaryReader.ReadInt16();
			var protocolId = binaryReader.ReadInt16();
			// The unit identifier is counted in the length field, so one is subtracted to get the
			// message size alone.
			var payloadByteCount = binaryReader.ReadInt16() - 1;
			var slaveAddress = (int)binaryReader.ReadByte();

			// Determine if the packet is the expected length
			if (binaryReader.BytesRemaining < payloadByteCount)
			{
				return new ReceiveModbusPacketResult<ModbusTcpPacket>(binary, PacketError.Incomplete, Strings.ReceivedModbusPacketIsIncomplete);
			}

			ReceiveModbusPacketResult ret;
			if (isResponse)
			{
				ret = GetResponseMessageFrom(binary, binaryReader.Position, payloadByteCount);
			}
			else
			{
				ret = GetRequestMessageFrom(binary, binaryReader.Position, payloadByteCount);
			}

			if (ret.HasFailed)
			{
				// The inner failure's error and message are passed on, but the result carries the
				// whole TCP buffer.
				return new ReceiveModbusPacketResult<ModbusTcpPacket>(binary, ret.Error, ret.Message);
			}

			// Advance position
			binaryReader.Position += ret.Packet.ToBinary().ByteCount;

			// Trim excess bytes beyond request
			if (binaryReader.BytesRemaining > 0)
			{
				// Bytes after the message, such as the start of the next frame, are cut off so the
				// packet holds only this frame.
				binary = new ImmutableByteBuffer(binary, 0, binaryReader.Position);
			}

			// Return success
			var packet = new ModbusTcpPacket(transactionId, protocolId, slaveAddress, (ModbusMessagePacket)ret.Packet, binary);
			return new ReceiveModbusPacketResult<ModbusTcpPacket>(packet);
		}

		#endregion

	}
}
