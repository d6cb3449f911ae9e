using System;

namespace Bribelio.Core.Operations
{
  /// <summary>
  /// Event data carrying the status of an operation's execution.
  /// </summary>
  public class ExecutionStatusEventArgs : EventArgs
  {
    public ExecutionStatusEventArgs(IExecutionStatus status)
    {
      if (status == null)
      {
        throw new ArgumentNullException("status");
      }
      m_status = status;
    }

    public IExecutionStatus Status
    {
      get { return m_status; }
    }

    private IExecutionStatus m_status;
  }
}
