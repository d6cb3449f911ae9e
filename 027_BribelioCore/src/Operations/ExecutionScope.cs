using System;
using System.Diagnostics.CodeAnalysis;

namespace Bribelio.Core.Operations
{
  /// <summary>
  ///   Holds the ongoing context information of an <see cref="Operation"/>
  ///   while the operation is being executed.
  /// </summary>
  /// 
  /// <remarks>
  ///   Operations are asynchronous by design, and as such provide no direct
  ///   result after execution. Instead, they return an <i>execution scope</i>,
  ///   representing the current status of execution and containing the 
  ///   necessary information to manage and track the execution.
  ///   <para>Clients typically will want to subscribe to an operation's 
  ///     <see cref="ExecutionScope.Ended">Ended</see> event. At that moment
  ///     they can then read the <see cref="Result"/>, which is guaranteed to
  ///     be a non-<c>null</c> object.</para>
  /// </remarks>
  /// 
  /// <threadsafety static="true" instance="false"/>
  /// 
  [SuppressMessage("Microsoft.Design", "CA1063:ImplementIDisposableCorrectly")]
  [SuppressMessage("Microsoft.Design", "CA1005:AvoidExcessiveParametersOnGenericTypes")]
  public sealed class ExecutionScope<TResult> : 
    IExecutionScope, IExecutionStatus, IDisposable
    where TResult : OperationResult, new()
  {
    /// <summary>
    ///   Raised when the execution has ended.
    /// </summary>
    ///
    public event EventHandler<EventArgs> Ended;

    #region PUBLIC INTERFACE

    /// <summary>
    ///   Creates and initializes a new execution scope.
    /// </summary>
    /// 
    public ExecutionScope (string operationName)
    {
      // Null names become empty so Name and ToString never return null.
      if (operationName == null)
        operationName = string.Empty;

      m_operationName = operationName;
      m_startTime     = Ticks.Now;
      // End time equals start time until Dispose sets it; EndTime refuses to expose it while
      // executing.
      m_endTime       = m_startTime;
      // A default result exists from the start, so Result is never null even if the operation
      // never sets one.
      m_result        = new TResult();
      m_tag           = null;
      m_wasDisposed   = false;

      // The status wrapper is created last, after every field it might read is initialised.
      m_executionStatus = new ExecutionStatus<TResult> (this);
    }


    /// <summary>
    ///   Gets the operation's name.
    /// </summary>
    /// 
    /// <seealso cref="System.Object.ToString()"/>
    /// 
    public string Name
    {
      get { return ToString(); }
    }


    /// <summary>
    ///   Gets a value indicating whether the execution is still going on.
    /// </summary>
    /// 
    /// <seealso cref="HasEnded"/>
    /// 
    public bool IsExecuting
    {
      // Execution state is tied solely to disposal: disposing the scope is how an operation
      // signals its end.
      get { return m_wasDisposed == false; }
    }


    /// <summary>
    ///   Gets a value indicating whether the execution has already ended.
    /// </summary>
    /// 
    /// <seealso cref="IsExecuting"/>
    /// 
    public bool HasEnded
    {
      get { return m_wasDisposed; }
    }


    /// <summary>
    ///   Gets the execution's <i>actual</i> starting date/time.
    /// </summary>
    /// 
    /// <seealso cref="EndTime"/>
    /// <seealso cref="ExecutionTime"/>
    /// 
    public DateTime StartTime
    {
      get { return m_startTime.ToDateTime(); }
    }
    

    /// <summary>
    ///   Gets the execution's <i>actual</i> ending date/time.
    /// </summary>
    /// 
    /// <exception cref="InvalidOperationException">
    ///   <para>If <see cref="IsExecuting"/> is <c>true</c>.</para>
    /// </exception>
    /// 
    /// <seealso cref="StartTime"/>
    /// <seealso cref="ExecutionTime"/>
    /// 
    public DateTime EndTime
    {
      get
      {
        if (IsExecuting)
          throw new InvalidOperationException ( "You cannot read the EndTime property until execution has ended." );

        return m_endTime.ToDateTime();
      }
    }


    /// <summary>
    ///   Gets the total time elapsed between <see cref="StartTime"/> and 
    ///   <see cref="EndTime"/>.
    /// </summary>
    /// 
    /// <seealso cref="StartTime"/>
    /// <seealso cref="EndTime"/>
    /// 
    public TimeSpan ExecutionTime
    {
      get
      {
        // While running this measures up to now, so repeated reads grow; after the end it is
        // fixed, e.g. a start at 10 s and end at 12.5 s gives 2.5 s.
        if (IsExecuting)
          return Ticks.Now.Subtract (m_startTime);
        else
          return m_endTime.Subtract (m_startTime);
      }
    }


    /// <summary>
    ///   Gets the result returned by the operation upon execution.
    /// </summary>
    ///
    /// <remarks>
    ///   <para>All operations are asynchronous, thus they do not return any
    ///     result directly. Clients then should wait for the
    ///     <see cref="Ended">Ended</see> event to raise before testing the
    ///     result.</para>
    ///   <para>The result object result will either be the one set by the 
    ///     operation <b>or</b> one automatically generated by the operation
    ///     framework: the client will <b>never</b> read a null value from this
    ///     property.</para>
    /// </remarks>
    /// 
    public TResult Result
    {
      get { return m_result; }

      set
      {
        // Null is rejected to keep the non-null guarantee of Result.
        if (value == null)
          throw new ArgumentNullException ("value");

        m_result = value;
      }
    }


    /// <summary>
    ///   Gets the result of the operation.
    /// </summary>
    /// 
    OperationResult IExecutionStatus.Result
    {
      get { return Result; }
    }


    /// <summary>
    ///   Gets the execution status for relaying information outside the 
    ///   operation.
    /// </summary>
    /// 
    public ExecutionStatus<TResult> Status
    {
      get { return m_executionStatus; }
    }


    /// <summary>
    ///   Gets the execution status for relaying information outside the 
    ///   operation.
    /// </summary>
    /// 
    IExecutionStatus IExecutionScope.Status
    {
      get { return Status; }
    }


    /// <summary>
    ///   Gets the compatible result type of this execution scope.
    /// </summary>
    /// 
    public Type ResultType
    {
      get { return typeof (TResult); }
    }


    /// <summary>
    ///   Gets and sets client-supplied, arbitrary data.
    /// </summary>
    /// 
    public object Tag
    {
      get { return m_tag; }
      set { m_tag = value; }
    }


    /// <summary>
    ///   Indicates whether Dispose has been called.
    /// </summary>
    /// 
    public bool WasDisposed
    {
      get { return m_wasDisposed; }
    }


    /// <summary>
    ///   Disposes of the operation's infrastructure.
    /// </summary>
    /// 
    public void Dispose()
    {
      Dispose (true);
      GC.SuppressFinalize (this);
    }


    #endregion  // PUBLIC INTERFACE

    #region OVERRIDES

    /// <summary>
    ///   Returns the operation's <see cref="Name">name</see>.
    /// </summary>
    /// 
    public override string ToString()
    {
      return m_operationName;
    }
    

    #endregion  // OVERRIDES

    #region IMPLEMENTATION

    [SuppressMessage("Microsoft.Usage", "CA1801:ReviewUnusedParameters", MessageId = "disposing")]
    private void Dispose (bool disposing)
    {
      // Only the first Dispose records the end time and raises Ended; later calls do nothing.
      if (m_wasDisposed)
        return;

      // Set before raising Ended so handlers already see HasEnded true and a readable EndTime.
      m_wasDisposed = true;
      m_endTime     = Ticks.Now;
        
      if (Ended != null)
        Ended (this, EventArgs.Empty);
    }


    #endregion  // IMPLEMENTATION

    #region DATA MEMBERS

    private string                m_operationName;
    private ExecutionStatus<TResult> m_executionStatus;
    private Ticks                 m_startTime;
    private Ticks                 m_endTime;
    private TResult               m_result;
    private object                m_tag;
    private bool                  m_wasDisposed;

    #endregion  // DATA MEMBERS
  }
}  // Bribelio.Core.Operations
