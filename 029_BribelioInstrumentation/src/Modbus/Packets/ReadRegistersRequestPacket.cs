using System;
using Bribelio.Core;
using Bribelio.Core.Collections;

namespace Bribelio.Instrumentation.Modbus.Packets
{

   /// <summary>
   /// Describes a request to read one or more holding registers over the MODBUS communications protocol.
   /// </summary>
   public sealed class ReadRegistersRequestPacket : ModbusRequestMessagePacket
   {
      #region Constants

      /// <summary>
      /// The number of bytes in a read registers request packet.
      /// </summary>
      public const int ByteLength = 5;

      /// <summary>
      /// The maximum number of registers which can be requested in a single read registers packet.
      /// </summary>
      public const int MaxRegisters = 125;

      #endregion

      #region Member Variables

      /// <summary>
      /// Keeps the caller's address, table included, so parsed and built packets report the same
      /// address they were made from.
      /// </summary>
      private ModbusDataAddress m_startingAddress;
      private int m_registerCount;

      #endregion

      #region Constructors

      /// <summary>
      /// Initializes a new instance of the ReadRegistersRequestPacket class.
      /// </summary>
      /// <param name="functionCode">The function code for the packet.</param>
      /// <param name="startingAddress">The starting address of holding registers to read.</param>
      /// <param name="registerCount">The number of registers to read.</param>
      /// <param name="binary">The binary representation of the packet.</param>
      private ReadRegistersRequestPacket(ModbusFunctionCode functionCode, ModbusDataAddress startingAddress,
         int registerCount, ImmutableByteBuffer binary) : base(functionCode, binary)
      {
         m_startingAddress = startingAddress;
         m_registerCount = registerCount;
      }

      #endregion

      #region Properties

      /// <summary>
      /// Gets the starting address of holding registers to read.
      /// </summary>
      public ModbusDataAddress StartingAddress
      {
         get
         {
            return m_startingAddress;
         }
      }

      /// <summary>
      /// Gets the number of registers to read.
      /// </summary>
      public int RegisterCount
      {
         get
         {
            return m_registerCount;
         }
      }

      #endregion

      #region Methods

      /// <summary>
      /// Constructs a read registers response packet for the current read registers request.
      /// </summary>
      /// <param name="registers">The holding registers read from the slave.  This collection must have as many
      /// elements as this packet requested.
      /// </param>
      /// <returns>The read registers response packet.</returns>
      public ReadRegistersResponsePacket ToResponse(ImmutableCollection<short> registers)
      {
         // Builds the reply from the request's starting address; the count of values is taken from
         // the collection, which must match RegisterCount.
         return ReadRegistersResponsePacket.From(m_startingAddress, registers);
      }

      #endregion

      #region Helper Functions

      /// <summary>
      /// Returns the read registers packet corresponding to the given raw data.
      /// </summary>
      /// <param name="startingAddress">The first register to read from in the slave device's data table.</param>
      /// <param name="registerCount">The number of registers to read.
      /// This value must be between 1 and <see cref="ReadRegistersRequestPacket.MaxRegisters" />.
      /// </param>
      /// <returns>The read registers packet.</returns>
      /// <exception cref="ArgumentException">
      /// Thrown if the starting address passed in is not a valid holding register or input register MODBUS address.
      /// </exception>
      /// <exception cref="ArgumentOutOfRangeException">
      /// Thrown if the given register count is outside the valid range for this type of packet.
      /// </exception>
      public static ReadRegistersRequestPacket From(ModbusDataAddress startingAddress, int registerCount)
      {
         // Validate arguments
         if (startingAddress.Table != ModbusDataTableType.HoldingRegisters &&
             startingAddress.Table != ModbusDataTableType.InputRegisters)
         {
            // Only the two register tables are allowed, because each maps to its own read function
            // code below.
            string message = "The ReadRegistersRequestPacket class cannot read from the '" +
               startingAddress.Table.ToString(ResourceServices.InvariantCulture) +
               "' table. It can only read from Holding Registers and Input Registers.";
            throw new ArgumentException(message, "startingAddress");
         }

         // Both ends are inclusive: 1 and 125 are allowed, while 0 and 126 throw.
         if (registerCount < 1 || registerCount > MaxRegisters)
         {
            throw new ArgumentOutOfRangeException("registerCount");
         }

         // Construct the packet
         ModbusFunctionCode functionCode;
         // The table chooses the function code, so callers never pass one in.
         if (startingAddress.Table == ModbusDataTableType.HoldingRegisters)
         {
            functionCode = ModbusFunctionCode.ReadHoldingRegisters;
         }
         else
         {
            functionCode = ModbusFunctionCode.ReadInputRegisters;
         }

         ByteBufferWriter packet = new ByteBufferWriter(new ByteBuffer());
         // Multi-byte fields are written with their bytes swapped, which puts the high byte first
         // on the wire.
         packet.SwapWrittenBytes = true;

         packet.Write(functionCode.NumericValue);
         // For example, a zero-based address of 5 with a count of 10 gives the bytes code, 00 05,
         // 00 0A, which is 5 bytes in all and equals ByteLength.
         packet.Write((short)startingAddress.ZeroBasedAddress);
         packet.Write((short)registerCount);

         ImmutableByteBuffer binary = new ImmutableByteBuffer(packet.Buffer);

         // Construct the read request packet
         return new ReadRegistersRequestPacket(functionCode, startingAddress, registerCount, binary);
      }

      /// <summary>
      /// Returns the read registers packet corresponding to the given raw data.
      /// </summary>
      /// <param name="binary">The binary data received from a serial communications port.</param>
      /// <returns>The read registers packet and a flag indicating if the parse succeeded.</returns>
      /// <exception cref="ArgumentNullException">Thrown if a required input argument is NULL.</exception>
      public static ReceiveModbusPacketResult<ReadRegistersRequestPacket> From(ImmutableByteBuffer binary)
      {
         if (binary == null)
         {
            throw new ArgumentNullException("binary");
         }

         ByteBufferReader reader = new ByteBufferReader(binary);
         // Must match the byte order used when writing, or the 16-bit fields come out reversed.
         reader.SwapReadBytes = true;

         // Verify that we received the entire packet.
         if (binary.ByteCount < ByteLength)
         {
            // A short buffer is reported as Incomplete rather than Invalid, so the caller can wait
            // for more bytes.
            return new ReceiveModbusPacketResult<ReadRegistersRequestPacket>(binary, PacketError.Incomplete,
               Strings.ReceivedModbusPacketIsIncomplete);
         }

         // Verify that the packet is the exact size expected.
         if (binary.ByteCount > ByteLength)
         {
            return new ReceiveModbusPacketResult<ReadRegistersRequestPacket>(binary, PacketError.Invalid,
               Strings.ReceivedModbusPacketIsTooLong);
         }

         // Verify that the function code is correct.
         ReadRegistersRequestPacket requestPacket = null;
         ModbusFunctionCode functionCode = ModbusFunctionCode.From(reader.ReadByte());

         // The exception-flagged form is rejected here; it is parsed by ExceptionResponsePacket
         // instead.
         if (functionCode.HasExceptionFlag ||
             (functionCode != ModbusFunctionCode.ReadHoldingRegisters &&
              functionCode != ModbusFunctionCode.ReadInputRegisters))
         {
            return new ReceiveModbusPacketResult<ReadRegistersRequestPacket>(binary, PacketError.Invalid,
               Strings.ReceivedModbusPacketIsInvalid);
         }

         // Read the register fields in the request.
         ModbusDataAddress startingAddress = ModbusDataAddress.FromZeroBasedAddress(
            functionCode.DataTableSupported, (ushort)reader.ReadInt16());
         // ReadInt16 is signed, so a count above 32767 on the wire becomes negative; like 0 or a
         // count past MaxRegisters, it makes the request invalid.
         int registerCount = reader.ReadInt16();
         if (registerCount < 1 || registerCount > MaxRegisters)
         {
            return new ReceiveModbusPacketResult<ReadRegistersRequestPacket>(binary, PacketError.Invalid,
               Strings.ReceivedModbusPacketIsInvalid);
         }

         // Store the binary message in a packet object
         requestPacket = new ReadRegistersRequestPacket(functionCode, startingAddress, registerCount, binary);
         return new ReceiveModbusPacketResult<ReadRegistersRequestPacket>(requestPacket);
      }

      #endregion
   }
}
