/*
 * Collects binary input for a receive step: each Process call replaces ReceivedBytes with the
 * newest chunk, appends that chunk to the running InputBuffer, and then passes itself to
 * InputHandler, which may end processing. OnStart requires a handler and empties both buffers.
 * ToResult packages the accumulated InputBuffer with the inherited Error and StatusMessage.
 */
using System;
using System.Collections.Generic;
using System.Linq;
using Bribelio.Core;
using Bribelio.Core.Operations;

namespace Bribelio.Instrumentation
{
  public class BinaryInputProcessor : InputProcessor
  {
    public BinaryInputProcessor()
    {
      m_inputHandler = null;
      m_inputBuffer = new ByteBuffer();
      m_receivedBytes = new ByteBuffer();
      m_readOnlyReceivedInput = new ReadOnlyByteBuffer(m_receivedBytes);
    }

    public ProcessBinaryInputHandler InputHandler
    {
      get { return m_inputHandler; }
      set { m_inputHandler = value; }
    }

    public ByteBuffer InputBuffer
    {
      get { return m_inputBuffer; }
    }

    public ReadOnlyByteBuffer ReceivedBytes
    {
      get { return m_readOnlyReceivedInput; }
    }

    public ReceiveBinaryInputResult ToResult()
    {
      return new ReceiveBinaryInputResult(m_inputBuffer, Error, StatusMessage);
    }

    protected override void OnStart()
    {
      if (m_inputHandler == null) throw new InvalidOperationException("The InputHandler property must be set before starting the BinaryInputProcessor.");
      m_inputBuffer.Clear();
      m_receivedBytes.Clear();
    }

    public void Process()
    {
      Process(null);
    }

    public void Process(IEnumerable<byte> receivedBytes)
    {
      // Cleared on every call, so ReceivedBytes shows only this call's chunk; Process() with null
      // leaves it empty but still invokes the handler.
      m_receivedBytes.Clear();

      if (receivedBytes != null)
      {
        m_receivedBytes.Append(receivedBytes);

        // LastReceiveTime moves only when bytes actually arrived; an empty sequence changes
        // neither InputBuffer nor the time.
        if (m_receivedBytes.ByteCount > 0)
        {
          m_inputBuffer.Append(receivedBytes);
          LastReceiveTime = Ticks.Now;
        }
      }

      if (m_inputHandler != null)
      {
        var e = new ProcessBinaryInputEventArgs(this);
        m_inputHandler(this, e);

        if (e.EndProcessing) Stop();
      }
    }

    private ProcessBinaryInputHandler m_inputHandler;
    private ByteBuffer m_inputBuffer;
    private ByteBuffer m_receivedBytes;
    private ReadOnlyByteBuffer m_readOnlyReceivedInput;
  }
}
