using System;
using Bribelio.Core;
using Bribelio.Core.Collections;

namespace Bribelio.Instrumentation.Modbus.Packets {
  /// <summary>
  /// Write Bit Response message packet.
  /// Contains the response to a request to write a single bit in a MODBUS RTU server.
  /// This response packet is exactly 5 bytes long, sans the slave address and CRC.
  /// </summary>
  public sealed class WriteBitResponsePacket : ModbusResponseMessagePacket {
    /// <summary>
    /// Gets the number of bytes in this packet.
    /// </summary>
    public const int ByteLength = 5;

    private ModbusDataAddress m_bitAddress;
    private Boolean m_valueToWrite;

    private WriteBitResponsePacket(ModbusDataAddress bitAddress, Boolean valueToWrite, ImmutableByteBuffer binary)
      : base(ModbusFunctionCode.WriteSingleCoil, binary) {
      
      m_bitAddress = bitAddress;
      m_valueToWrite = valueToWrite;
    }

    /// <summary>
    /// Gets the address of the bit that has been written to.
    /// </summary>
    public ModbusDataAddress BitAddress {
      get { return m_bitAddress; }
    }
    
    /// <summary>
    /// Gets the value that has been written to the addressed bit.
    /// </summary>
    public Boolean ValueToWrite {
      get { return m_valueToWrite; }
    }

    /// <summary>
    /// Create a Modbus 'Write Single Coil' response packet.
    /// </summary>
    /// <param name="bitAddress">The address of the coil referenced by the response.</param>
    /// <param name="valueToWrite">The value that has been written to the coil.</param>
    /// <returns>Response packet containing the resulting request.</returns>
    /// <exception cref="ArgumentException"><paramref name="bitAddress"/>.<see cref="ModbusDataAddress.Table"/> is not <see cref="ModbusDataTableType.Coils"/>.</exception> 
    public static WriteBitResponsePacket From(ModbusDataAddress bitAddress, Boolean valueToWrite) {
      if (bitAddress.Table != ModbusDataTableType.Coils) {
        String message = "The MODBUS 'Write Single Coil' response cannot reference the '"
          + bitAddress.Table.ToString(ResourceServices.InvariantCulture) 
          + "' table. It can only reference the '"
          + ModbusDataTableType.Coils.ToString(ResourceServices.InvariantCulture)
          + "' table.";
        throw new ArgumentException(message, "bitAddress");
      }

      ByteBufferWriter writer = new ByteBufferWriter(new ByteBuffer());
      // With swapped bytes, 0xFF00 goes out as FF 00, the coil ON value.
      writer.SwapWrittenBytes = true;

      writer.Write(ModbusFunctionCode.WriteSingleCoil.NumericValue);
      // The same Int16 cast applies as for registers; the bit pattern is kept for addresses above
      // 32767.
      writer.Write((Int16) bitAddress.ZeroBasedAddress);
      // The unchecked cast is needed because 0xFF00 (65280) does not fit in Int16; it becomes -256
      // with the same bits.
      writer.Write(valueToWrite ? unchecked((Int16) 0xFF00) : ((Int16) 0x0000));

      ImmutableByteBuffer binary = new ImmutableByteBuffer(writer.Buffer);

      return new WriteBitResponsePacket(bitAddress, valueToWrite, binary);
    }   
    
    /// <summary>
    /// Receive a Modbus 'Write Single Coil' response packet.
    /// </summary>
    /// <param name="binary">Received binary data from which the response is to be parsed.</param>
    /// <returns>Wrapper around the received response packet, which may be empty or incomplete if the result indicates so.</returns>
    public static ReceiveModbusPacketResult<WriteBitResponsePacket> From(ImmutableByteBuffer binary) {
      if (binary == null) {
        throw new ArgumentNullException("binary");
      }

      ByteBufferReader reader = new ByteBufferReader(binary);
      reader.SwapReadBytes = true;

      // Fewer than 5 bytes is treated as incomplete and can be retried; more than 5 is invalid.
      if (reader.BytesRemaining < ByteLength) {
        return new ReceiveModbusPacketResult<WriteBitResponsePacket>(binary, PacketError.Incomplete, Strings.ReceivedModbusPacketIsIncomplete);
      }
      if (binary.ByteCount > ByteLength) {
        return new ReceiveModbusPacketResult<WriteBitResponsePacket>(binary, PacketError.Invalid, Strings.ReceivedModbusPacketIsTooLong);
      }

      ModbusFunctionCode functionCode = ModbusFunctionCode.From(reader.ReadByte());
      // An exception response has the exception flag set and is rejected, even if the base code is
      // Write Single Coil.
      if (functionCode.HasExceptionFlag || functionCode != ModbusFunctionCode.WriteSingleCoil) {
        return new ReceiveModbusPacketResult<WriteBitResponsePacket>(binary, PacketError.Invalid, Strings.ReceivedModbusPacketIsInvalid);
      }

      ModbusDataAddress bitAddress = ModbusDataAddress.FromZeroBasedAddress(ModbusDataTableType.Coils, unchecked((UInt16) reader.ReadInt16()));
      // Any non-zero value reads as true, not just 0xFF00, so 0x0001 is also accepted as ON.
      Boolean valueToWrite = (reader.ReadInt16() == 0x0000) ? false : true;

      WriteBitResponsePacket packet = new WriteBitResponsePacket(bitAddress, valueToWrite, binary);

      return new ReceiveModbusPacketResult<WriteBitResponsePacket>(packet);
    }
  }
}
