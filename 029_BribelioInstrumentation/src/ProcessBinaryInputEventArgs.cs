using System;
using Bribelio.Core;

namespace Bribelio.Instrumentation
{
  /// <summary>
  /// Gives an input handler the state of the <see cref="BinaryInputProcessor"/> that called it;
  /// the handler sets EndProcessing once it has what it waits for.
  /// </summary>
  public class ProcessBinaryInputEventArgs : EventArgs
  {
    public ProcessBinaryInputEventArgs(BinaryInputProcessor processor)
    {
      if (processor == null) throw new ArgumentNullException("processor");
      m_processor = processor;
      m_endProcessing = false;
    }

    /// <summary>
    /// Every byte received since processing started; a handler may remove bytes it has used.
    /// </summary>
    public ByteBuffer InputBuffer
    {
      get { return m_processor.InputBuffer; }
    }

    /// <summary>
    /// The bytes received by this call only.
    /// </summary>
    public ReadOnlyByteBuffer ReceivedBytes
    {
      get { return m_processor.ReceivedBytes; }
    }

    public Ticks LastReceiveTime
    {
      get { return m_processor.LastReceiveTime; }
    }

    public TimeSpan ProcessTime
    {
      get { return m_processor.ProcessTime; }
    }

    public CommunicationsError Error
    {
      get { return m_processor.Error; }
      set { m_processor.Error = value; }
    }

    public string StatusMessage
    {
      get { return m_processor.StatusMessage; }
      set { m_processor.StatusMessage = value; }
    }

    public bool EndProcessing
    {
      get { return m_endProcessing; }
      set { m_endProcessing = value; }
    }

    private BinaryInputProcessor m_processor;
    private bool m_endProcessing;
  }
}
