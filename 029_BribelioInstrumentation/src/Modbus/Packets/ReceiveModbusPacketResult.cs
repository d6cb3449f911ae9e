using System;
using System.Collections.Generic;
using Bribelio.Core;

namespace Bribelio.Instrumentation.Modbus.Packets
{
    /// <summary>
    /// The result of reading a Modbus packet from received bytes: the packet on success, otherwise
    /// the packet error and a message.
    /// </summary>
    public class ReceiveModbusPacketResult : ReceiveBinaryPacketResult
    {
        /// <summary>Initializes a successful result holding <paramref name="packet"/>.</summary>
        /// <exception cref="ArgumentNullException">
        /// <paramref name="packet"/> is <see langword="null"/>.
        /// </exception>
        public ReceiveModbusPacketResult(ModbusPacket packet)
            : base(GetBinaryFrom(packet), PacketError.None)
        {
            m_packet = packet;
        }

        /// <summary>Initializes a result that holds no packet.</summary>
        /// <param name="binary">The bytes received.</param>
        /// <param name="error">Why no packet could be read.</param>
        /// <param name="message">A message describing the error.</param>
        public ReceiveModbusPacketResult(IEnumerable<byte> binary, PacketError error, string message)
            : base(binary, error, message)
        {
            m_packet = null;
        }

        /// <summary>Gets the packet read, or <see langword="null"/> if none was.</summary>
        public ModbusPacket Packet { get { return m_packet; } }

        /// <summary>
        /// Returns the same result typed for the packet class <typeparamref name="TPacket"/>,
        /// which the packet must be.
        /// </summary>
        /// <exception cref="InvalidCastException">
        /// The packet is not a <typeparamref name="TPacket"/>.
        /// </exception>
        public ReceiveModbusPacketResult<TPacket> ToResult<TPacket>() where TPacket : ModbusPacket
        {
            if (m_packet == null)
            {
                return new ReceiveModbusPacketResult<TPacket>(Bytes, Error, Message);
            }
            return new ReceiveModbusPacketResult<TPacket>((TPacket)m_packet);
        }

        private static ImmutableByteBuffer GetBinaryFrom(ModbusPacket packet)
        {
            if (packet == null) throw new ArgumentNullException("packet");
            return packet.ToBinary();
        }

        private ModbusPacket m_packet;
    } // class ReceiveModbusPacketResult

    /// <summary>
    /// The result of reading a Modbus packet of class <typeparamref name="TPacket"/>.
    /// </summary>
    public class ReceiveModbusPacketResult<TPacket> : ReceiveModbusPacketResult where TPacket : ModbusPacket
    {
        /// <summary>Initializes a successful result holding <paramref name="packet"/>.</summary>
        public ReceiveModbusPacketResult(TPacket packet)
            : base(packet)
        {
        }

        /// <summary>Initializes a result that holds no packet.</summary>
        public ReceiveModbusPacketResult(IEnumerable<byte> binary, PacketError error, string message)
            : base(binary, error, message)
        {
        }

        /// <summary>Gets the packet read, or <see langword="null"/> if none was.</summary>
        public new TPacket Packet { get { return (TPacket)base.Packet; } }
    } // class ReceiveModbusPacketResult<TPacket>
} // namespace Bribelio.Instrumentation.Modbus.Packets
