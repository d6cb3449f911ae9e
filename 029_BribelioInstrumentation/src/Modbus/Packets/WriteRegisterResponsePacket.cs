using System;
using Bribelio.Core;
using Bribelio.Core.Collections;

namespace Bribelio.Instrumentation.Modbus.Packets {
  /// <summary>
  /// Write Register Response message packet.
  /// Contains the response to a request to write a 16-bit register in a MODBUS RTU server.
  /// This response packet is exactly 5 bytes long, sans the slave address and CRC.
  /// </summary>
  public sealed class WriteRegisterResponsePacket : ModbusResponseMessagePacket {
    /// <summary>
    /// Gets the number of bytes in this packet.
    /// </summary>
    public const int ByteLength = 5;

    private ModbusDataAddress m_registerAddress;
    private Int16 m_valueToWrite;

    private WriteRegisterResponsePacket(ModbusDataAddress registerAddress, Int16 valueToWrite, ImmutableByteBuffer binary)
      : base(ModbusFunctionCode.WriteSingleRegister, binary) {

      m_registerAddress = registerAddress;
      m_valueToWrite = valueToWrite;
    }

    /// <summary>
    /// Gets the address of the register that has been written to.
    /// </summary>
    public ModbusDataAddress RegisterAddress {
      get { return m_registerAddress; }
    }

    /// <summary>
    /// Gets the 16-bit value that has ben written to the addressed register.
    /// </summary>
    public Int16 ValueToWrite {
      get { return m_valueToWrite; }
    }

    /// <summary>
    /// Create a Modbus 'Write Single Register' response packet.
    /// </summary>
    /// <param name="registerAddress">The address of the register referenced by the response.</param>
    /// <param name="valueToWrite">The value that has been written to the register.</param>
    /// <returns>Response packet containing the resulting request.</returns>
    /// <exception cref="ArgumentException"><paramref name="registerAddress"/>.<see cref="ModbusDataAddress.Table"/> is not <see cref="ModbusDataTableType.HoldingRegisters"/>.</exception> 
    public static WriteRegisterResponsePacket From(ModbusDataAddress registerAddress, Int16 valueToWrite) {
      if (registerAddress.Table != ModbusDataTableType.HoldingRegisters) {
        String message = "The MODBUS 'Write Single Register' response cannot reference the '" 
          + registerAddress.Table.ToString(ResourceServices.InvariantCulture) 
          + "' table. It can only referenc the '"
          + ModbusDataTableType.HoldingRegisters.ToString(ResourceServices.InvariantCulture) 
          + "' table.";
        throw new ArgumentException(message, "registerAddress");
      }

      ByteBufferWriter writer = new ByteBufferWriter(new ByteBuffer());
      // Swapped byte order puts each 16-bit field high byte first, so address 0x0102 goes out as
      // 01 02.
      writer.SwapWrittenBytes = true;

      writer.Write(ModbusFunctionCode.WriteSingleRegister.NumericValue);
      // The zero-based address is cast to Int16, so addresses above 32767 are written as negative
      // values that still carry the same 16 bits.
      writer.Write((Int16)registerAddress.ZeroBasedAddress);
      writer.Write(valueToWrite);

      // The result is function code (1 byte), address (2) and value (2), which makes the
      // ByteLength of 5.
      ImmutableByteBuffer binary = new ImmutableByteBuffer(writer.Buffer);

      return new WriteRegisterResponsePacket(registerAddress, valueToWrite, binary);
    }   

    /// <summary>
    /// Receive a Modbus 'Write Single Register' response packet.
    /// </summary>
    /// <param name="binary">Received binary data from which the response is to be parsed.</param>
    /// <returns>Wrapper around the received response packet, which may be empty or incomplete if the result indicates so.</returns>
    public static ReceiveModbusPacketResult<WriteRegisterResponsePacket> From(ImmutableByteBuffer binary) {
      if (binary == null) {
        throw new ArgumentNullException("binary");
      }

      ByteBufferReader reader = new ByteBufferReader(binary);
      // Must match the byte swap used when building, or the address and value would read back with
      // their bytes reversed.
      reader.SwapReadBytes = true;

      // A short buffer is reported as incomplete rather than invalid, so the caller can wait for
      // more bytes and try again.
      if (reader.BytesRemaining < ByteLength) {
        return new ReceiveModbusPacketResult<WriteRegisterResponsePacket>(binary, PacketError.Incomplete, Strings.ReceivedModbusPacketIsIncomplete);
      }
      // Anything over 5 bytes is rejected outright and never truncated, so a buffer holding a
      // trailing CRC or a second frame fails here.
      if (binary.ByteCount > ByteLength) {
        return new ReceiveModbusPacketResult<WriteRegisterResponsePacket>(binary, PacketError.Invalid, Strings.ReceivedModbusPacketIsTooLong);
      }

      ModbusFunctionCode functionCode = ModbusFunctionCode.From(reader.ReadByte());
      // An exception response has the flag set on the same function code, so it is rejected here
      // even when the lower bits match.
      if (functionCode.HasExceptionFlag || functionCode != ModbusFunctionCode.WriteSingleRegister) {
        return new ReceiveModbusPacketResult<WriteRegisterResponsePacket>(binary, PacketError.Invalid, Strings.ReceivedModbusPacketIsInvalid);
      }

      // The table is always HoldingRegisters, because nothing in the received bytes says which
      // table was meant.
      ModbusDataAddress registerAddress = ModbusDataAddress.FromZeroBasedAddress(ModbusDataTableType.HoldingRegisters, (ushort)reader.ReadInt16());
      Int16 valueToWrite = reader.ReadInt16();

      WriteRegisterResponsePacket packet = new WriteRegisterResponsePacket(registerAddress, valueToWrite, binary);

      return new ReceiveModbusPacketResult<WriteRegisterResponsePacket>(packet);
    }

  }
}
