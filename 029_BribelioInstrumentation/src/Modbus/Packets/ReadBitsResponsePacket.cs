/*
 * Builds and parses the Modbus response to a read of coils or discrete inputs: a function code
 * byte, a byte count byte, then the packed bit data held by ModbusBitDataPacket. Building chooses
 * the function code from the starting address's table. Parsing checks the header in order,
 * reporting Incomplete when more bytes may still arrive and Invalid when they cannot make a valid
 * packet.
 */
using System;
using System.Collections.Generic;
using Bribelio.Core;
using Bribelio.Core.Collections;
using Bribelio.Core.Operations;

namespace Bribelio.Instrumentation.Modbus.Packets
{
  public sealed class ReadBitsResponsePacket : ModbusResponseMessagePacket
  {
    private ReadBitsResponsePacket(ModbusFunctionCode functionCode, ModbusBitDataPacket data, ImmutableByteBuffer binary)
      : base(functionCode, binary)
    {
      m_data = data;
    }

    #region Public Properties

    public ImmutableCollection<bool> Bits
    {
      get { return m_data.Bits; }
    }

    #endregion Public Properties

    #region Public Methods

    public static int ExpectedByteLengthFor(int bitCount)
    {
      // Two header bytes, for function code and byte count, precede the data, so the total is two
      // more than the data length.
      return 2 + ModbusBitDataPacket.ExpectedByteLengthFor(bitCount);
    }

    public static ReadBitsResponsePacket From(ModbusDataAddress startingAddress, IEnumerable<bool> bits)
    {
      return From(startingAddress, new ImmutableCollection<bool>(bits));
    }

    public static ReadBitsResponsePacket From(ModbusDataAddress startingAddress, ImmutableCollection<bool> bits)
    {
      return From(startingAddress, ModbusBitDataPacket.From(bits));
    }

    public static ReadBitsResponsePacket From(ModbusDataAddress startingAddress, ModbusBitDataPacket data)
    {
      if (startingAddress.Table != ModbusDataTableType.Coils && startingAddress.Table != ModbusDataTableType.DiscreteInputs)
      {
        const string message = "Argument must address a Coil or Discrete Input.";
        throw new ArgumentException(message, "startingAddress");
      }

      if (data == null) throw new ArgumentNullException("data");

      ModbusFunctionCode functionCode;

      // Coils map to Read Coils and discrete inputs to Read Discrete Inputs; the earlier check
      // leaves no other table.
      if (startingAddress.Table == ModbusDataTableType.Coils)
      {
        functionCode = ModbusFunctionCode.ReadCoils;
      }
      else
      {
        functionCode = ModbusFunctionCode.ReadDiscreteInputs;
      }

      // Serialized as the function code, the data length as one byte, then the data bytes
      // themselves.
      var wb = new ByteBufferWriter(new ByteBuffer());
      wb.Write(functionCode.NumericValue);
      wb.Write((byte) data.ToBinary().ByteCount);
      wb.Write(data.ToBinary());

      var binary = new ImmutableByteBuffer(wb.Buffer);
      return new ReadBitsResponsePacket(functionCode, data, binary);
    }

    public static ReceiveModbusPacketResult<ReadBitsResponsePacket> From(ImmutableByteBuffer binary)
    {
      if (binary == null) throw new ArgumentNullException("binary");

      ReceiveModbusPacketResult<ModbusBitDataPacket> dataResult;

      var rb = new ByteBufferReader(binary);

      // Fewer than two bytes means the header has not fully arrived, so this is Incomplete rather
      // than Invalid.
      if (binary.ByteCount < 2)
      {
        return new ReceiveModbusPacketResult<ReadBitsResponsePacket>(binary, PacketError.Incomplete, Strings.ReceivedModbusPacketIsIncomplete);
      }
      else
      {
        var functionCode = ModbusFunctionCode.From(rb.ReadByte());
        // An exception response, or any function code other than the two reads, is Invalid here.
        if (functionCode.HasExceptionFlag || (functionCode != ModbusFunctionCode.ReadCoils && functionCode != ModbusFunctionCode.ReadDiscreteInputs))
        {
          return new ReceiveModbusPacketResult<ReadBitsResponsePacket>(binary, PacketError.Invalid, Strings.ReceivedModbusPacketIsInvalid);
        }

        int byteCount = rb.ReadByte();

        // The byte count must equal the bytes left exactly. With a count of 2, one remaining byte
        // is Incomplete and three are TooLong, while a zero count is always Invalid.
        if (byteCount < 1) return new ReceiveModbusPacketResult<ReadBitsResponsePacket>(binary, PacketError.Invalid, Strings.ReceivedModbusPacketIsInvalid);
        if (byteCount > rb.BytesRemaining) return new ReceiveModbusPacketResult<ReadBitsResponsePacket>(binary, PacketError.Incomplete, Strings.ReceivedModbusPacketIsIncomplete);
        if (byteCount < rb.BytesRemaining) return new ReceiveModbusPacketResult<ReadBitsResponsePacket>(binary, PacketError.Invalid, Strings.ReceivedModbusPacketIsTooLong);

        // The data sub-packet sees exactly byteCount bytes, and its own failure is passed on with
        // its error and message.
        dataResult = ModbusBitDataPacket.From(new ImmutableByteBuffer(rb.ReadByteRange(byteCount)));

        if (dataResult.HasFailed)
        {
          return new ReceiveModbusPacketResult<ReadBitsResponsePacket>(binary, dataResult.Error, dataResult.Message);
        }

        var packet = new ReadBitsResponsePacket(functionCode, dataResult.Packet, binary);
        return new ReceiveModbusPacketResult<ReadBitsResponsePacket>(packet);
      }
    }

    #endregion Public Methods

    #region Public Constants

    public const int MaxBits = 2000;

    #endregion Public Constants

    #region Private Fields

    private ModbusBitDataPacket m_data;

    #endregion Private Fields
  }
}
