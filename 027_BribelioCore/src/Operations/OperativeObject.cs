using System;
using System.Collections.Generic;
using System.Diagnostics.CodeAnalysis;

namespace Bribelio.Core.Operations
{
  /// <summary>
  ///   Base class for an object that executes operations of its own, each tracked by an
  ///   <see cref="ExecutionScope{TResult}"/>.
  /// </summary>
  /// 
  /// <threadsafety instance="false" static="true"/>
  /// 
  public class OperativeObject
  {
    /// <summary>
    ///   Raised after an operation begun by this object has ended.
    /// </summary>
    /// 
    public event EventHandler<ExecutionStatusEventArgs> EndedOperation;

    #region PUBLIC INTERFACE

    /// <summary>
    ///   Initializes an instance that runs one operation at a time.
    /// </summary>
    /// 
    protected OperativeObject() : this (false)
    {
    }


    /// <summary>
    ///   Initializes an instance of the <see cref="OperativeObject"/> class.
    /// </summary>
    /// 
    /// <param name="supportsConcurrentOperations">
    ///   Tells whether or not more than one operation may execute at a time.
    /// </param>
    /// 
    public OperativeObject (bool supportsConcurrentOperations)
    {
      m_supportsConcurrentOperations = supportsConcurrentOperations;
      m_operationScopes              = new List<IExecutionScope>();
      m_lastOperationScope           = null;
    }


    /// <summary>
    ///   Tells whether or not more than one operation may execute at a time.
    /// </summary>
    /// 
    public bool SupportsConcurrentOperations
    {
      get { return m_supportsConcurrentOperations; }
    }


    /// <summary>
    ///   Tells whether or not an operation begun by this object is still executing.
    /// </summary>
    /// 
    public bool IsExecutingOperation
    {
      get
      {
        // A scope stops executing as soon as it is disposed, before any of its Ended handlers
        // run, so an operation started from such a handler is not refused.
        foreach (IExecutionScope scope in m_operationScopes)
          if (scope.IsExecuting)
            return true;

        return false;
      }
    }


    /// <summary>
    ///   Tells whether or not no operation begun by this object is executing.
    /// </summary>
    /// 
    public bool IsNotExecutingOperation
    {
      get { return IsExecutingOperation == false; }
    }


    /// <summary>
    ///   Gets the status of the last operation begun, or null if none was.
    /// </summary>
    /// 
    public IExecutionStatus LastOperation
    {
      get
      {
        if (m_lastOperationScope == null)
          return null;

        return m_lastOperationScope.Status;
      }
    }

    #endregion  // PUBLIC INTERFACE

    #region OPERATIONS

    /// <summary>
    ///   Gets the scope of the last operation begun, or null if none was.
    /// </summary>
    /// 
    protected IExecutionScope LastOperationScope
    {
      get { return m_lastOperationScope; }
    }


    /// <summary>
    ///   Begins an operation; the operation ends when the returned scope is disposed.
    /// </summary>
    /// 
    /// <exception cref="System.InvalidOperationException">
    ///   <para>If concurrent operations are not supported and another operation is still
    ///     executing.</para>
    /// </exception>
    /// 
    [SuppressMessage("Microsoft.Design", "CA1004:GenericMethodsShouldProvideTypeParameter")]
    protected ExecutionScope<TResult> BeginOperation<TResult> (string name)
      where TResult : OperationResult, new()
    {
      if (m_supportsConcurrentOperations == false && IsExecutingOperation)
        throw new InvalidOperationException ( "This object can only execute one operation at a time." );

      OnStartingOperation (name);

      var scope = new ExecutionScope<TResult> (name);
      scope.Ended += OnOperationScopeEnded;

      m_lastOperationScope = scope;
      m_operationScopes.Add (scope);

      return scope;
    }


    /// <summary>
    ///   Called before an operation begins.
    /// </summary>
    /// 
    protected virtual void OnStartingOperation (string name)
    {
      // Nothing by default.
    }


    /// <summary>
    ///   Called after an operation has ended, when it no longer counts as executing; raises
    ///   <see cref="EndedOperation"/>.
    /// </summary>
    /// 
    protected virtual void OnEndedOperation (IExecutionStatus operationStatus)
    {
      if (EndedOperation != null)
        EndedOperation (this, new ExecutionStatusEventArgs (operationStatus));
    }

    #endregion  // OPERATIONS

    #region IMPLEMENTATION

    private void OnOperationScopeEnded (object sender, EventArgs e)
    {
      IExecutionScope scope = (IExecutionScope) sender;
      scope.Ended -= OnOperationScopeEnded;

      m_operationScopes.Remove (scope);

      OnEndedOperation (scope.Status);
    }

    #endregion  // IMPLEMENTATION

    #region DATA MEMBERS

    private bool                  m_supportsConcurrentOperations;
    private List<IExecutionScope> m_operationScopes;
    private IExecutionScope       m_lastOperationScope;

    #endregion  // DATA MEMBERS
  }  // OperativeObject
}  // Bribelio.Core.Operations
