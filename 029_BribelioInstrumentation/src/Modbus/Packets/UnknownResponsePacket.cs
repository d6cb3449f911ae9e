/*
 * Represents a Modbus response whose function code has no specific packet type. Packets are either
 * built from a function code plus optional data, or checked from received bytes. Parsing reports
 * empty input as incomplete and exception-flagged codes as invalid, and keeps any other buffer
 * whole.
 */
using System.Collections.Generic;
using System;
using Bribelio.Core;

namespace Bribelio.Instrumentation.Modbus.Packets
{
    public sealed class UnknownResponsePacket
                : ModbusResponseMessagePacket
    {
        private UnknownResponsePacket(ModbusFunctionCode functionCode, ImmutableByteBuffer binary)
            : base(functionCode, binary)
        { }

        public static UnknownResponsePacket From(ModbusFunctionCode functionCode, IEnumerable<byte> data)
        {
            ByteBuffer messageBuffer = new ByteBuffer();
            ByteBufferWriter messageBufferWriter = new ByteBufferWriter(messageBuffer);
            messageBufferWriter.Write(functionCode.NumericValue);
            // With null data the message holds only the one function-code byte.
            if (data != null) {
                messageBufferWriter.Write(data);
            }
            ImmutableByteBuffer immutableBuffer = new ImmutableByteBuffer(messageBufferWriter.Buffer);
            return new UnknownResponsePacket(functionCode, immutableBuffer);
        }

        public static ReceiveModbusPacketResult<UnknownResponsePacket> From(ImmutableByteBuffer binary)
        {
            if (binary == null) { throw new ArgumentNullException("binary"); }
            // An empty buffer lacks even the function-code byte, so it counts as incomplete rather
            // than invalid.
            if (binary.ByteCount < 1) {
                return new ReceiveModbusPacketResult<UnknownResponsePacket>(binary, PacketError.Incomplete, Strings.ReceivedModbusPacketIsIncomplete);
            }
            ModbusFunctionCode functionCode = ModbusFunctionCode.From(binary[0]);
            // Exception responses set the flag on the function code and are refused here.
            if (functionCode.HasExceptionFlag) {
                return new ReceiveModbusPacketResult<UnknownResponsePacket>(
                            binary,
                            PacketError.Invalid,
                            Strings.ReceivedModbusPacketIsInvalid);
            }
            // The received buffer is kept unchanged, leading function-code byte included.
            UnknownResponsePacket packet = new UnknownResponsePacket(functionCode, binary);
            return new ReceiveModbusPacketResult<UnknownResponsePacket>(packet);
        }
    }
}
