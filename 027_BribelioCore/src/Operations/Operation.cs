/*
 * Base class for named operations run through Execute. Each call refuses to start while the
 * previous run is still executing, creates a fresh ExecutionScope, raises Started, hands the scope
 * to the derived OnExecute and returns the scope's status. When the scope ends, Ended fires with
 * its result, followed by Succeeded or Failed depending on the result's HasSucceeded. The latest
 * scope is kept so that IsExecuting and LastExecution describe the most recent run.
 */
using System;
using System.Diagnostics.CodeAnalysis;
using Bribelio.Core.Multitasking;

namespace Bribelio.Core.Operations
{
  [SuppressMessage("Microsoft.Design", "CA1001:TypesThatOwnDisposableFieldsShouldBeDisposable")]
  public abstract class Operation<TResult> : IOperation where TResult : OperationResult, new()
  {
    public event EventHandler<EventArgs> Started;
    public event EventHandler<OperationResultEventArgs<TResult>> Ended;
    public event EventHandler<OperationResultEventArgs<TResult>> Succeeded;
    public event EventHandler<OperationResultEventArgs<TResult>> Failed;

    protected Operation(string name)
    {
      // An empty name is also reported as ArgumentNullException.
      if (String.IsNullOrEmpty(name))
      {
        throw new ArgumentNullException("name");
      }
      m_name = name;
      m_executionScope = null;
    }

    public override string ToString()
    {
      return m_name;
    }

    public string Name
    {
      get { return ToString(); }
    }

    public ExecutionStatus<TResult> Execute()
    {
      if (IsExecuting)
      {
        throw new InvalidOperationException("The operation is already in the middle of execution.");
      }
      // A new scope per run; a status returned by an earlier call still points at its own scope.
      m_executionScope = new ExecutionScope<TResult>(Name);
      // Subscribing before OnExecute means an end reached during OnExecute itself is still
      // observed.
      m_executionScope.Ended += OnExecutionScopeEnded;
      if (Started != null)
      {
        Started(this, EventArgs.Empty);
      }

      OnExecute(m_executionScope);

      // Returns as soon as OnExecute returns; whether the run has ended by then depends on the
      // derived class.
      return m_executionScope.Status;
    }

    IExecutionStatus IOperation.Execute()
    {
      return Execute();
    }

    public bool IsExecuting
    {
      get
      {
        // Before the first Execute there is no scope, so this reports not executing.
        if (m_executionScope == null)
        {
          return false;
        }
        return m_executionScope.IsExecuting;
      }
    }

    public bool IsNotExecuting
    {
      get { return !IsExecuting; }
    }

    public ExecutionStatus<TResult> LastExecution
    {
      get
      {
        if (m_executionScope == null)
        {
          return null;
        }
        return m_executionScope.Status;
      }
    }

    IExecutionStatus IOperation.LastExecution
    {
      get { return LastExecution; }
    }

    protected abstract void OnExecute(ExecutionScope<TResult> scope);

    protected ExecutionScope<TResult> ExecutionScope
    {
      get { return m_executionScope; }
    }

    private void OnExecutionScopeEnded(object sender, EventArgs e)
    {
      // Unsubscribing makes this handler run at most once per scope.
      m_executionScope.Ended -= OnExecutionScopeEnded;
      // The same args object goes to Ended and then to Succeeded or Failed.
      OperationResultEventArgs<TResult> args = new OperationResultEventArgs<TResult>(m_executionScope.Result);
      if (Ended != null)
      {
        Ended(this, args);
      }

      TResult result = m_executionScope.Result;
      if (result.HasSucceeded)
      {
        if (Succeeded != null)
        {
          Succeeded(this, args);
        }
        return;
      }

      // The operation did not succeed; let the subscribers know that things went awry.
      if (Failed != null)
      {
        Failed(this, args);
      }
    }

    private string m_name;
    private ExecutionScope<TResult> m_executionScope;
  }
}
