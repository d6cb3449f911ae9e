using System;
using Bribelio.Core;

namespace Bribelio.Instrumentation.Modbus.Packets
{

   /// <summary>
   /// Describes a request to write to one holding register over the MODBUS communications protocol.
   /// </summary>
   public sealed class WriteRegisterRequestPacket : ModbusRequestMessagePacket
   {
      #region Constants

      /// <summary>
      /// The number of bytes in a write register request packet.
      /// </summary>
      public const int ByteLength = 5;

      #endregion

      #region Member Variables

      /// <summary>
      /// Always in the HoldingRegisters table: From rejects other tables and parsing forces this
      /// table.
      /// </summary>
      private ModbusDataAddress m_registerAddress;
      private short m_valueToWrite;

      #endregion

      #region Constructors

      /// <summary>
      /// Initializes a new instance of the WriteRegisterRequestPacket class.
      /// </summary>
      /// <param name="registerAddress">The MODBUS address of the holding register to write.</param>
      /// <param name="valueToWrite">The value to write into the holding register.</param>
      /// <param name="binary">The binary representation of the packet.</param>
      private WriteRegisterRequestPacket(ModbusDataAddress registerAddress, short valueToWrite, ImmutableByteBuffer binary) :
         base(ModbusFunctionCode.WriteSingleRegister, binary)
      {
         m_registerAddress = registerAddress;
         m_valueToWrite = valueToWrite;
      }

      #endregion

      #region Properties

      /// <summary>
      /// Gets the MODBUS address of the holding register to write.
      /// </summary>
      public ModbusDataAddress RegisterAddress
      {
         get
         {
            return m_registerAddress;
         }
      }

      /// <summary>
      /// Gets the value to write into the holding register.
      /// </summary>
      public short ValueToWrite
      {
         get
         {
            return m_valueToWrite;
         }
      }

      #endregion

      #region Methods

      /// <summary>
      /// Constructs a write register response packet for the current write register request.
      /// </summary>
      /// <returns>The write register response packet.</returns>
      public WriteRegisterResponsePacket ToResponse()
      {
         // The reply echoes the same address and value, as the single-register write reply does.
         return WriteRegisterResponsePacket.From(m_registerAddress, m_valueToWrite);
      }

      #endregion

      #region Helper Functions

      /// <summary>
      /// Returns the write register packet for the given register address and value.
      /// </summary>
      /// <param name="registerAddress">The MODBUS address of the holding register to write.</param>
      /// <param name="valueToWrite">The value to write into the holding register.</param>
      /// <returns>The write register packet.</returns>
      /// <exception cref="ArgumentException">Thrown if the MODBUS address is not relative to the holding register
      /// table.</exception>
      public static WriteRegisterRequestPacket From(ModbusDataAddress registerAddress, short valueToWrite)
      {
         // Only holding registers can be written; input registers cannot.
         if (registerAddress.Table != ModbusDataTableType.HoldingRegisters)
         {
            string message = "The MODBUS 'Write Single Register' request cannot write to the '" +
               registerAddress.Table.ToString(ResourceServices.InvariantCulture) +
               "' table. It can only write to the '" +
               ModbusDataTableType.HoldingRegisters.ToString(ResourceServices.InvariantCulture) + "' table.";
            throw new ArgumentException(message, "registerAddress");
         }

         ByteBufferWriter packet = new ByteBufferWriter(new ByteBuffer());
         // The address and value are sent high byte first.
         packet.SwapWrittenBytes = true;

         packet.Write(ModbusFunctionCode.WriteSingleRegister.NumericValue);
         packet.Write((short)registerAddress.ZeroBasedAddress);
         // The value is sent as a raw 16 bits, so -1 goes out as FF FF.
         packet.Write(valueToWrite);

         ImmutableByteBuffer binary = new ImmutableByteBuffer(packet.Buffer);

         // Construct the write register request packet
         return new WriteRegisterRequestPacket(registerAddress, valueToWrite, binary);
      }

      /// <summary>
      /// Returns the write register packet corresponding to the given raw data.
      /// </summary>
      /// <param name="binary">The binary packet received from the port.</param>
      /// <returns>The write register packet and a flag indicating if the parse succeeded.</returns>
      /// <exception cref="ArgumentNullException">Thrown if a required input argument is NULL.</exception>
      public static ReceiveModbusPacketResult<WriteRegisterRequestPacket> From(ImmutableByteBuffer binary)
      {
         if (binary == null)
         {
            throw new ArgumentNullException("binary");
         }

         ByteBufferReader reader = new ByteBufferReader(binary);
         reader.SwapReadBytes = true;

         // Verify that we received the entire packet.
         if (binary.ByteCount < ByteLength)
         {
            return new ReceiveModbusPacketResult<WriteRegisterRequestPacket>(binary, PacketError.Incomplete,
               Strings.ReceivedModbusPacketIsIncomplete);
         }

         // Verify that the packet is the exact size expected.
         if (binary.ByteCount > ByteLength)
         {
            return new ReceiveModbusPacketResult<WriteRegisterRequestPacket>(binary, PacketError.Invalid,
               Strings.ReceivedModbusPacketIsTooLong);
         }

         // Verify that the function code is correct.
         WriteRegisterRequestPacket requestPacket = null;
         // The exact function code must match; a flagged or different code makes the packet
         // Invalid.
         ModbusFunctionCode functionCode = ModbusFunctionCode.From(reader.ReadByte());

         if (functionCode.HasExceptionFlag || functionCode != ModbusFunctionCode.WriteSingleRegister)
         {
            return new ReceiveModbusPacketResult<WriteRegisterRequestPacket>(binary, PacketError.Invalid,
               Strings.ReceivedModbusPacketIsInvalid);
         }

         // Read the register fields in the request.
         ModbusDataAddress registerAddress = ModbusDataAddress.FromZeroBasedAddress(
            ModbusDataTableType.HoldingRegisters, (ushort)reader.ReadInt16());
         // The value is read back as signed, matching the short that From writes.
         short valueToWrite = reader.ReadInt16();

         // Store the binary message in a packet object
         requestPacket = new WriteRegisterRequestPacket(registerAddress, valueToWrite, binary);
         return new ReceiveModbusPacketResult<WriteRegisterRequestPacket>(requestPacket);
      }

      #endregion
   }
}
