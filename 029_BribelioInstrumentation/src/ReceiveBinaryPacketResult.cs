using System.Collections.Generic;
using Bribelio.Core;
using Bribelio.Core.Operations;

namespace Bribelio.Instrumentation
{
   /// <summary>
   /// Describes the bytes received for a packet and whether a packet could be read from them.
   /// </summary>
   public class ReceiveBinaryPacketResult : OperationResult
   {
      // Member Variables
      private ImmutableByteBuffer m_bytes;
      private PacketError m_error;

      /// <summary>
      /// Initializes a new instance of the ReceiveBinaryPacketResult class.
      /// </summary>
      /// <param name="receivedBytes">The bytes received; null is read as none.</param>
      /// <param name="error">The packet error, <see cref="PacketError.None"/> for success.</param>
      public ReceiveBinaryPacketResult(IEnumerable<byte> receivedBytes, PacketError error)
         : this(receivedBytes, error, string.Empty)
      {
      }

      /// <summary>
      /// Initializes a new instance of the ReceiveBinaryPacketResult class.
      /// </summary>
      /// <param name="receivedBytes">The bytes received; null is read as none.</param>
      /// <param name="error">The packet error, <see cref="PacketError.None"/> for success.</param>
      /// <param name="message">A message describing the success or failure.</param>
      public ReceiveBinaryPacketResult(IEnumerable<byte> receivedBytes, PacketError error, string message)
         : base(error == PacketError.None, message)
      {
         if (receivedBytes == null)
         {
            receivedBytes = ImmutableByteBuffer.Empty;
         }

         // An immutable buffer is kept as it is; any other sequence is copied.
         m_bytes = receivedBytes as ImmutableByteBuffer;
         if (m_bytes == null)
         {
            m_bytes = new ImmutableByteBuffer(receivedBytes);
         }

         m_error = error;
      }

      #region Properties

      /// <summary>
      /// Gets the bytes received.
      /// </summary>
      public ImmutableByteBuffer Bytes
      {
         get
         {
            return m_bytes;
         }
      }

      /// <summary>
      /// Gets a value describing the type of packet error that occurred.
      /// </summary>
      public PacketError Error
      {
         get
         {
            return m_error;
         }
      }

      #endregion
   }
}
