/*
 * A view of one ExecutionScope that forwards name, timing and result queries to it and raises its
 * own Ended event whenever the scope ends, with itself as the sender. Result throws while the
 * scope still reports that it is executing.
 */
using System;

namespace Bribelio.Core.Operations
{
  public sealed class ExecutionStatus<TResult> : IExecutionStatus
    where TResult : OperationResult, new()
  {
    public event EventHandler<EventArgs> Ended;

    public ExecutionStatus(ExecutionScope<TResult> scope)
    {
      if (scope == null)
      {
        throw new ArgumentNullException("scope");
      }
      m_scope = scope;
      // The handler is never removed, so the status relays each Ended the scope raises.
      m_scope.Ended += OnExecutionEnded;
    }

    public override string ToString()
    {
      return m_scope.Name;
    }

    public string Name
    {
      get { return ToString(); }
    }

    public bool IsExecuting
    {
      get { return m_scope.IsExecuting; }
    }

    public bool HasEnded
    {
      get { return m_scope.HasEnded; }
    }

    public DateTime StartTime
    {
      get { return m_scope.StartTime; }
    }

    public DateTime EndTime
    {
      get { return m_scope.EndTime; }
    }

    public TimeSpan ExecutionTime
    {
      get { return m_scope.ExecutionTime; }
    }

    public TResult Result
    {
      get
      {
        if (IsExecuting)
        {
          throw new InvalidOperationException("You cannot read the Result property until execution has ended.");
        }
        return m_scope.Result;
      }
    }

    OperationResult IExecutionStatus.Result
    {
      // Goes through the typed Result, so the same executing check applies.
      get { return Result; }
    }

    public Type ResultType
    {
      get { return m_scope.ResultType; }
    }

    private void OnExecutionEnded(object sender, EventArgs e)
    {
      if (Ended != null)
      {
        // Sends EventArgs.Empty rather than passing on the scope's own event data.
        Ended(this, EventArgs.Empty);
      }
    }

    private ExecutionScope<TResult> m_scope;
  }
}
