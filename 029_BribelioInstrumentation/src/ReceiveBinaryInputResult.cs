/*
 * Carries the bytes a receive produced together with a communications error; it succeeds exactly
 * when the error is None.
 */
using System.Collections.Generic;
using Bribelio.Core;
using Bribelio.Core.Operations;

namespace Bribelio.Instrumentation
{
  public class ReceiveBinaryInputResult : OperationResult
  {
    /// <summary>
    /// The default is a successful result with no bytes and an empty message.
    /// </summary>
    public ReceiveBinaryInputResult()
      : this(ImmutableByteBuffer.Empty, CommunicationsError.None, string.Empty)
    {
    }

    public ReceiveBinaryInputResult(IEnumerable<byte> receivedBytes, CommunicationsError error, string message)
      : base((error == CommunicationsError.None), message)
    {
      // Null bytes become empty. An ImmutableByteBuffer is stored by reference, and any other
      // sequence is wrapped in a new ImmutableByteBuffer.
      if (receivedBytes == null) receivedBytes = ImmutableByteBuffer.Empty;

      var input = receivedBytes as ImmutableByteBuffer;

      if (input != null)
      {
        m_receivedBytes = input;
      }
      else
      {
        m_receivedBytes = new ImmutableByteBuffer(receivedBytes);
      }

      m_error = error;
    }

    public ImmutableByteBuffer Bytes
    {
      get { return m_receivedBytes; }
    }

    public CommunicationsError Error
    {
      get { return m_error; }
    }

    ImmutableByteBuffer m_receivedBytes;
    CommunicationsError m_error;
  }
}
