using Bribelio.Core;

namespace Bribelio.Instrumentation
{

   /// <summary>
   /// Describes the result of a read and write operation over a binary communications channel.
   /// </summary>
   public class BinaryCommunicationsResult : CommunicationsResult
   {
      // Member Variables
      private ImmutableByteBuffer m_sentBytes;
      /// <summary>
      /// Never null after construction, so callers can read Received without a null check.
      /// </summary>
      private ReceiveBinaryPacketResult m_receivedBytes;

      #region Constructors

      /// <summary>
      /// Initializes a new instance of the BinaryCommunicationsResult class.
      /// </summary>
      public BinaryCommunicationsResult()
      {
         m_sentBytes = ImmutableByteBuffer.Empty;
         // An empty received result with no error, matching the default success state of the base
         // class.
         m_receivedBytes = new ReceiveBinaryPacketResult(null, PacketError.None);
      }

      /// <summary>
      /// Initializes a new instance of the BinaryCommunicationsResult class.
      /// </summary>
      /// <param name="sentBytes">The bytes sent through the communications channel.</param>
      /// <param name="receiveResult">The bytes received through the communications channel, including the describe how
      /// errors were detected within the bytes which were received.</param>
      public BinaryCommunicationsResult(ImmutableByteBuffer sentBytes, ReceiveBinaryPacketResult receiveResult) :
         base(receiveResult.HasSucceeded ? CommunicationsError.None : CommunicationsError.BadInputReceived,
            receiveResult.Message)
      {
         // Null is replaced by Empty so that SentBytes is never null.
         if (sentBytes == null)
         {
            sentBytes = ImmutableByteBuffer.Empty;
         }

         m_sentBytes = sentBytes;
         m_receivedBytes = receiveResult;
      }

      /// <summary>
      /// Initializes a new instance of the BinaryCommunicationsResult class.
      /// </summary>
      /// <param name="sentBytes">The bytes sent through the communications channel.</param>
      /// <param name="receiveResult">The bytes received through the communications channel, including the describe how
      /// errors were detected within the bytes which were received.</param>
      /// <param name="error">A value describing the type of error that occurred, if one did occur.</param>
      /// <param name="failureMessage">A message describing the success or failure of the operation.</param>
      public BinaryCommunicationsResult(ImmutableByteBuffer sentBytes, ReceiveBinaryPacketResult receiveResult,
         CommunicationsError error, string failureMessage) : base(error, failureMessage)
      {
         if (sentBytes == null)
         {
            sentBytes = ImmutableByteBuffer.Empty;
         }

         m_sentBytes = sentBytes;

         // Only this overload replaces a null receive result; the other overload reads
         // receiveResult before its body runs, so it needs a non-null value.
         if (receiveResult == null)
         {
            receiveResult = new ReceiveBinaryPacketResult(null, PacketError.None);
         }

         m_receivedBytes = receiveResult;
      }

      #endregion

      #region Properties

      /// <summary>
      /// Gets the bytes which were sent through the communications channel.
      /// </summary>
      public ImmutableByteBuffer SentBytes
      {
         get
         {
            return m_sentBytes;
         }
      }

      /// <summary>
      /// Gets the bytes which were received through the communications channel.
      /// </summary>
      public ReceiveBinaryPacketResult Received
      {
         get
         {
            return m_receivedBytes;
         }
      }

      #endregion
   }
}
