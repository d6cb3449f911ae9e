using System;
using System.Diagnostics.CodeAnalysis;

namespace Bribelio.Core.Operations
{
  /// <summary>
  ///   Relays the execution status from inner operations to the
  ///   specified enclosing instance.
  /// </summary>
  /// 
  /// <threadsafety instance="false" static="true"/>
  /// 
  public class ExecutionStatusRelay<TResult> 
    where TResult : OperationResult, new()
  {
    #region PUBLIC INTERFACE

    /// <summary>
    /// Creates a new instance of the <see cref="ExecutionStatusRelay{TResult}"/> class.
    /// </summary>
    /// 
    /// <param name="target">Indicates the enclosing operation.</param>
    /// 
    /// <exception cref="System.ArgumentNullException">
    ///   <para>If <paramref name="target"/> is a null reference.</para>
    /// </exception>
    /// 
    public ExecutionStatusRelay (ExecutionScope<TResult> target)
    {
      if (target == null)
        throw new ArgumentNullException ("target");

      m_target = target;
      m_source = null;
    }


    /// <summary>
    /// Gets or sets the relay source of execution. This operation should be 
    /// the operated started by the enclosing target.
    /// </summary>
    /// 
    /// <exception cref="System.ArgumentException">
    ///   <para>If the type of the specified operation is incompatible
    ///     with the target operation.</para>
    /// </exception>
    /// 
    public IExecutionStatus Source
    {
      get { return m_source; }

      set
      {
        // Assigning the current source again is a no-op, avoiding a duplicate subscription.
        if (value == m_source)
          return;

        // Only a still-running source is subscribed, so only one needs unsubscribing.
        if (m_source            != null &&
            m_source.IsExecuting)
          m_source.Ended -= OnSourceExecutionEnded;

        // The source result must be assignable to TResult, so the cast in CopyExecutionStatus
        // never yields null.
        if (value != null && m_target.ResultType.IsAssignableFrom (value.ResultType) == false)
          throw new ArgumentException ( "The Source's Result property is incompatible with the Target's Result property.", "value" );

        m_source = value;
        // A source that has already ended is copied immediately, since its Ended event will not
        // fire again.
        CopyExecutionStatus();

        if (m_source != null &&
            m_source.IsExecuting)
          m_source.Ended += OnSourceExecutionEnded;
      }
    }


    /// <summary>
    ///   Gets the enclosing operation, the one to receive the relay of execution
    ///   status from the <see cref="Source">Source</see> inner operation.
    /// </summary>
    /// 
    public ExecutionScope<TResult> Target
    {
      get { return m_target; }
    }


    #endregion  // PUBLIC INTERFACE

    #region IMPLEMENTATION

    private void OnSourceExecutionEnded (object sender, EventArgs e)
    {
      CopyExecutionStatus();
      m_source.Ended -= OnSourceExecutionEnded;
    }


    private void CopyExecutionStatus()
    {
      if (m_source == null)
        return;

      // Once the target has ended, later source results are ignored; the first completion wins.
      if (m_target.HasEnded)
        return;

      if (m_source.HasEnded)
      {
        m_target.Result = m_source.Result as TResult;
        // The result is set before Dispose so Ended handlers of the target read the relayed
        // result.
        m_target.Dispose();
      }
    }

    #endregion  // IMPLEMENTATION

    #region DATA MEMBERS
    
    private ExecutionScope<TResult>  m_target;
    private IExecutionStatus m_source;
    #endregion  // DATA MEMBERS
  }  // ExecutionStatusRelay
}  // Bribelio.Core.Operations
