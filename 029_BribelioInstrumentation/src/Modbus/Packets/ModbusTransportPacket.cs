using System;
using Bribelio.Core;

namespace Bribelio.Instrumentation.Modbus.Packets
{
    /// <summary>
    /// Represents a Modbus message framed for one transport protocol (ASCII, RTU or TCP): the
    /// slave address and the message, with the protocol's own framing around them.
    /// </summary>
    /// <seealso cref="ModbusProtocol"/>
    public abstract class ModbusTransportPacket : ModbusPacket
    {
        /// <summary>Initializes a new instance of this class.</summary>
        /// <param name="slaveAddress">The slave address.</param>
        /// <param name="message">The message carried by the packet.</param>
        /// <param name="binary">The whole frame.</param>
        /// <exception cref="ArgumentNullException">
        /// <paramref name="message"/> or <paramref name="binary"/> is <see langword="null"/>.
        /// </exception>
        protected ModbusTransportPacket(int slaveAddress, ModbusMessagePacket message, ImmutableByteBuffer binary)
            : base(binary)
        {
            if (message == null) throw new ArgumentNullException("message");
            m_slaveAddress = slaveAddress;
            m_message = message;
        }

        /// <summary>Gets the transport protocol of this packet.</summary>
        public abstract ModbusProtocol Protocol { get; }

        /// <summary>Gets the slave address.</summary>
        public int SlaveAddress { get { return m_slaveAddress; } }

        /// <summary>Gets the message carried by the packet.</summary>
        public ModbusMessagePacket Message { get { return m_message; } }

        /// <summary>Gets the function code of the message.</summary>
        public ModbusFunctionCode FunctionCode { get { return m_message.FunctionCode; } }

        /// <summary>
        /// Reads the request message in <paramref name="count"/> bytes of
        /// <paramref name="binary"/> starting at <paramref name="index"/>, choosing the packet
        /// class by the function code.
        /// </summary>
        protected static ReceiveModbusPacketResult GetRequestMessageFrom(ImmutableByteBuffer binary, int index, int count)
        {
            ImmutableByteBuffer message;
            ReceiveModbusPacketResult result = GetMessageBinaryFrom(binary, index, count, out message);
            if (result != null) return result;

            ModbusFunctionCode functionCode = ModbusFunctionCode.From(message[0]);
            if (functionCode == ModbusFunctionCode.ReadCoils || functionCode == ModbusFunctionCode.ReadDiscreteInputs)
                return ReadBitsRequestPacket.From(message);
            if (functionCode == ModbusFunctionCode.ReadHoldingRegisters || functionCode == ModbusFunctionCode.ReadInputRegisters)
                return ReadRegistersRequestPacket.From(message);
            if (functionCode == ModbusFunctionCode.WriteSingleCoil)
                return WriteBitRequestPacket.From(message);
            if (functionCode == ModbusFunctionCode.WriteSingleRegister)
                return WriteRegisterRequestPacket.From(message);
            return UnknownRequestPacket.From(message);
        }

        /// <summary>
        /// Reads the response message in <paramref name="count"/> bytes of
        /// <paramref name="binary"/> starting at <paramref name="index"/>, choosing the packet
        /// class by the function code; a code with the exception flag gives an exception response.
        /// </summary>
        protected static ReceiveModbusPacketResult GetResponseMessageFrom(ImmutableByteBuffer binary, int index, int count)
        {
            ImmutableByteBuffer message;
            ReceiveModbusPacketResult result = GetMessageBinaryFrom(binary, index, count, out message);
            if (result != null) return result;

            ModbusFunctionCode functionCode = ModbusFunctionCode.From(message[0]);
            if (functionCode.HasExceptionFlag)
                return ExceptionResponsePacket.From(message);
            if (functionCode == ModbusFunctionCode.ReadCoils || functionCode == ModbusFunctionCode.ReadDiscreteInputs)
                return ReadBitsResponsePacket.From(message);
            if (functionCode == ModbusFunctionCode.ReadHoldingRegisters || functionCode == ModbusFunctionCode.ReadInputRegisters)
                return ReadRegistersResponsePacket.From(message);
            if (functionCode == ModbusFunctionCode.WriteSingleCoil)
                return WriteBitResponsePacket.From(message);
            if (functionCode == ModbusFunctionCode.WriteSingleRegister)
                return WriteRegisterResponsePacket.From(message);
            return UnknownResponsePacket.From(message);
        }

        /// <summary>
        /// Cuts the message bytes out of the frame; returns a failed result when there are none.
        /// </summary>
        private static ReceiveModbusPacketResult GetMessageBinaryFrom(ImmutableByteBuffer binary, int index, int count, out ImmutableByteBuffer message)
        {
            if (binary == null) throw new ArgumentNullException("binary");
            if (index < 0) throw new ArgumentOutOfRangeException("index");

            message = null;
            if (count < 1 || index + count > binary.ByteCount)
            {
                return new ReceiveModbusPacketResult<ModbusMessagePacket>(binary, PacketError.Incomplete, Strings.ReceivedModbusPacketIsIncomplete);
            }

            message = new ImmutableByteBuffer(binary, index, count);
            return null;
        }

        private int m_slaveAddress;
        private ModbusMessagePacket m_message;
    } // class ModbusTransportPacket
} // namespace Bribelio.Instrumentation.Modbus.Packets
