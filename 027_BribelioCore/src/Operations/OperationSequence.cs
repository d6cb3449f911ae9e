/*
 * Runs a list of child operations one at a time and ends its own scope once the list is used up or
 * a child fails. OnExecute resets the cursor and calls ExecuteNextOperation. That method starts
 * the child at the cursor, then either calls itself at once if the child already ended or waits
 * for the child's Ended event, whose handler calls back in. The sequence's result is the last
 * child's result, the failing child's result, or Succeeded when the list is empty.
 */
using System;

namespace Bribelio.Core.Operations
{
  /// <summary>
  ///   Sequences other operations.
  /// </summary>
  /// 
  /// <threadsafety static="true" instance="false" />
  /// 
  public class OperationSequence : Operation<OperationResult>
  {
    #region Public Interface

    /// <summary>
    ///   Creates a new operation sequence.
    /// </summary>
    /// 
    public OperationSequence (string name) : base (name)
    {
      m_operations        = new OperationCollection();
      // Changing the list while the sequence runs would shift the cursor, so additions are
      // rejected during execution.
      m_operations.AddingItem += m_operations_AddingItem;
      m_executionStatus   = null;
      m_nextOperationIndex = 0;
    }


    /// <summary>
    ///   Gets a sequence of operations.
    /// </summary>
    /// 
    public OperationCollection Sequence
    {
      get { return m_operations; }
    }

    #endregion


    #region Internal methods
    
    protected override void OnExecute (ExecutionScope<OperationResult> scope)
    {
      if (m_operations.Count <= 0)
      {
        scope.Result = OperationResults.Succeeded;
        scope.Dispose();
        return;
      }

      // Reset so a repeated execution starts from the first child and ignores the previous run's
      // last status.
      m_executionStatus    = null;
      m_nextOperationIndex = 0;

      ExecuteNextOperation();
    }


    private void ExecuteNextOperation()
    {
      if (m_executionStatus != null)
      {
        if (m_executionStatus.IsExecuting)
          throw new InvalidOperationException ( "Cannot execute the next operation in the sequence until the previous one has finished." );

        // A failed child stops the sequence here, so the remaining children are never started.
        if (m_executionStatus.Result.HasFailed)
        {
          ExecutionScope.Result = m_executionStatus.Result;
          m_executionStatus     = null;
          
          ExecutionScope.Dispose();
          return;
        }
      }

      if (m_nextOperationIndex >= m_operations.Count)
      {
        if (m_executionStatus != null)
          ExecutionScope.Result = m_executionStatus.Result;
        else
          ExecutionScope.Result = OperationResults.Succeeded;

        m_executionStatus     = null;
        ExecutionScope.Dispose();
        return;
      }

      // The cursor advances before any waiting, so the Ended callback picks up the following
      // child.
      m_executionStatus = m_operations[m_nextOperationIndex].Execute();
      m_nextOperationIndex++;

      // Children that end synchronously are chained by recursion, nesting one call per such child.
      if (m_executionStatus.HasEnded)
        ExecuteNextOperation();
      else
        m_executionStatus.Ended += m_executionStatus_Ended;
    }

    #endregion  // Internal methods


    #region Event handlers

    private void m_operations_AddingItem (object sender, OperationEventArgs e)
    {
      if (IsExecuting)
        throw new InvalidOperationException ( "You cannot add/remove operations in the sequence while the sequence is being executed." );
    }


    private void m_executionStatus_Ended (object sender, EventArgs e)
    {
      // Unsubscribing first makes the handler run once per child.
      m_executionStatus.Ended -= m_executionStatus_Ended;

      ExecuteNextOperation();
    }

    #endregion  // Event handlers


    #region Private members

    OperationCollection m_operations;
    IExecutionStatus    m_executionStatus;
    int                 m_nextOperationIndex;

    #endregion  // Private members
  }
}  // Bribelio.Core.Operations
