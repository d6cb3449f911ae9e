using System;

namespace Bribelio.Core.Operations
{
  /// <summary>
  /// Event data carrying the result of an ended operation.
  /// </summary>
  public class OperationResultEventArgs<TResult> : EventArgs
    where TResult : OperationResult
  {
    public OperationResultEventArgs(TResult result)
    {
      m_result = result;
    }

    public TResult Result
    {
      get { return m_result; }
    }

    private TResult m_result;
  }
}
