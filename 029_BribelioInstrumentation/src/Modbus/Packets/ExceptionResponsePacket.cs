using System;
using Bribelio.Core;

namespace Bribelio.Instrumentation.Modbus.Packets
{

   /// <summary>
   /// Describes a response packet to a MODBUS request which was unsuccessful.
   /// </summary>
   public sealed class ExceptionResponsePacket : ModbusResponseMessagePacket
   {
      #region Constants

      /// <summary>
      /// The number of bytes in an exception response packet.
      /// </summary>
      public const int ByteLength = 2;

      #endregion

      #region Member Variables

      /// <summary>
      /// Holds the reason code from the slave.
      /// </summary>
      private ModbusExceptionCode m_exceptionCode;

      #endregion

      #region Constructors

      /// <summary>
      /// Initializes a new instance of the ExceptionResponsePacket class.
      /// </summary>
      /// <param name="functionCode">The function code for the packet.</param>
      /// <param name="exceptionCode">The exception code describing why the request failed.</param>
      /// <param name="binary">The binary representation of the packet.</param>
      private ExceptionResponsePacket(ModbusFunctionCode functionCode, ModbusExceptionCode exceptionCode,
         ImmutableByteBuffer binary) : base(functionCode, binary)
      {
         m_exceptionCode = exceptionCode;
      }

      #endregion

      #region Properties

      /// <summary>
      /// Gets the exception code describing why the request failed.
      /// </summary>
      public ModbusExceptionCode ExceptionCode
      {
         get
         {
            return m_exceptionCode;
         }
      }

      #endregion

      #region Helper Functions

      /// <summary>
      /// Returns the exception response packet for the given function code and exception code.
      /// </summary>
      /// <param name="functionCode">The function code for the request which failed.</param>
      /// <param name="exceptionCode">The exception code describing why the request failed.</param>
      /// <returns>The exception response packet.</returns>
      public static ExceptionResponsePacket From(ModbusFunctionCode functionCode, ModbusExceptionCode exceptionCode)
      {
         // Construct the exception response packet.
         if (functionCode.HasExceptionFlag == false)
         {
            // Adds the exception flag so callers can pass the plain function code of the failed
            // request; a code that is already flagged is left as it is.
            functionCode = functionCode.AddExceptionFlag();
         }

         ByteBufferWriter responsePacket = new ByteBufferWriter(new ByteBuffer());
         // Both fields are single bytes, so no byte swapping is needed, giving exactly ByteLength
         // (2) bytes.
         responsePacket.Write(functionCode.NumericValue);
         responsePacket.Write(exceptionCode.NumericValue);

         ImmutableByteBuffer binary = new ImmutableByteBuffer(responsePacket.Buffer);

         return new ExceptionResponsePacket(functionCode, exceptionCode, binary);
      }

      /// <summary>
      /// Returns the exception response packet corresponding to the given raw data.
      /// </summary>
      /// <param name="binary">The binary data received from a serial communications port.</param>
      /// <returns>The exception response packet and a flag indicating if the parse succeeded.</returns>
      /// <exception cref="ArgumentNullException">Thrown if a required input argument is NULL.</exception>
      public static ReceiveModbusPacketResult<ExceptionResponsePacket> From(ImmutableByteBuffer binary)
      {
         if (binary == null)
         {
            throw new ArgumentNullException("binary");
         }

         ByteBufferReader reader = new ByteBufferReader(binary);
         // The swap setting has no effect here, because only single bytes are read.
         reader.SwapReadBytes = true;

         // Verify that we received the entire packet.
         if (binary.ByteCount < ByteLength)
         {
            // Fewer than 2 bytes is treated as still arriving rather than as an error.
            return new ReceiveModbusPacketResult<ExceptionResponsePacket>(binary, PacketError.Incomplete,
               Strings.ReceivedModbusPacketIsIncomplete);
         }

         // Verify that the packet is the exact size expected.
         if (binary.ByteCount > ByteLength)
         {
            return new ReceiveModbusPacketResult<ExceptionResponsePacket>(binary, PacketError.Invalid,
               Strings.ReceivedModbusPacketIsTooLong);
         }

         // Verify that the function code is correct.
         ModbusFunctionCode functionCode = ModbusFunctionCode.From(reader.ReadByte());

         // An unflagged code means the reply is a normal response, so it cannot be parsed as an
         // exception packet.
         if (!functionCode.HasExceptionFlag)
         {
            return new ReceiveModbusPacketResult<ExceptionResponsePacket>(binary, PacketError.Invalid,
               Strings.ReceivedModbusPacketIsInvalid);
         }

         // Read the exception code in the response.
         ModbusExceptionCode exceptionCode = ModbusExceptionCode.From(reader.ReadByte());

         // Store the binary message in a packet object
         ExceptionResponsePacket responsePacket = new ExceptionResponsePacket(functionCode, exceptionCode, binary);
         return new ReceiveModbusPacketResult<ExceptionResponsePacket>(responsePacket);
      }

      #endregion
   }
}
