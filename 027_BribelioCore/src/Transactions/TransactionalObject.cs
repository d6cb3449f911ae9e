using System;
using System.Diagnostics.CodeAnalysis;
using Bribelio.Core.Operations;

namespace Bribelio.Core.Transactions
{
  /// <summary>
  ///   Base class for an object being the source and/or target of transactions.
  /// </summary>
  /// 
  /// <threadsafety instance="false" static="true"/>
  /// 
  [SuppressMessage("Microsoft.Design", "CA1001:TypesThatOwnDisposableFieldsShouldBeDisposable")]
  public class TransactionalObject : OperativeObject, ITransactionalObject
  {
    #region PUBLIC INTERFACE

    /// <summary>
    ///   Raised when a transaction starts.
    /// </summary>
    /// 
    public event EventHandler<EventArgs> StartedTransaction;


    /// <summary>
    ///   Raised when a transaction has ended.
    /// </summary>
    /// 
    public event EventHandler<EventArgs> EndedTransaction;


    /// <summary>
    ///   Initializes an instance of the <see cref="TransactionalObject"/> class.
    /// </summary>
    /// 
    protected TransactionalObject() : this (false)
    {
    }


    /// <summary>
    ///   Initializes an instance of the <see cref="TransactionalObject"/> class.
    /// </summary>
    /// 
    /// <param name="supportsConcurrentOperations">
    ///   Tells whether or not the transaction can support more than one operation 
    ///   at a time.
    /// </param>
    /// 
    public TransactionalObject (bool supportsConcurrentOperations) 
      : base (supportsConcurrentOperations)
    {
      m_currentTransaction            = null;
      m_wasTransactionStartedInternally = false;
      // Created last because the manager subscribes to this object's EndedTransaction event.
      m_transactionRequestManager     = new TransactionRequestManager (this);
    }


    /// <summary>
    ///   Starts a transaction.
    /// </summary>
    /// 
    /// <returns>
    ///   A <see cref="TransactionScope"/> that notifies the transaction 
    ///   owner (including itself, if it was started internally as a side-effect 
    ///   of executing an 
    ///   <see cref="ITransactionalObject">ITransactionalObject</see> operation)
    ///   that the transaction has ended.
    /// </returns>
    /// 
    /// <exception cref="System.InvalidOperationException">
    ///   <para>If the <see cref="ITransactionalObject">ITransactionalObject</see>
    ///     is already executing a transaction.</para>
    /// </exception>
    /// 
    public TransactionScope BeginTransaction (string name)
    {
      if (IsExecutingTransaction)
        throw new InvalidOperationException ( "A TransactionalObject can only execute one transaction at a time." );

      // The transaction is stored before StartedTransaction is raised, so handlers already see
      // IsExecutingTransaction true.
      m_currentTransaction = new TransactionScope (name);
      m_currentTransaction.Ended += OnTransactionEnded;

      if (StartedTransaction != null)
        StartedTransaction (this, EventArgs.Empty);

      return m_currentTransaction;
    }


    private void OnTransactionEnded (object sender, EventArgs e)
    {
      m_currentTransaction.Ended -= OnTransactionEnded;
      // Cleared before EndedTransaction is raised, so the request manager reacting to that event
      // can begin the next transaction.
      m_currentTransaction = null;

      m_wasTransactionStartedInternally = false;
      
      // ITransactionalObject currently only supports serial operations
      
      if (IsExecutingOperation)
        throw new InvalidOperationException ( "The transaction has been ended before its operation(s) have finished execution." );

      if (EndedTransaction != null)
        EndedTransaction (this, EventArgs.Empty);
    }


    /// <summary>
    /// Tells whether or not this
    /// <see cref="ITransactionalObject"/> is executing a transaction.
    /// </summary>
    /// 
    public bool IsExecutingTransaction
    {
      get
      {
        // A scope that has ended but has not yet been cleared also counts as not executing.
        if (m_currentTransaction == null)
          return false;

        return m_currentTransaction.IsExecuting;
      }
    }


    /// <summary>
    /// Tells whether or not this
    /// <see cref="ITransactionalObject"/> is not executing a transaction,
    /// and thus may start a new one with <see cref="BeginTransaction"/>.
    /// </summary>
    /// 
    public bool IsNotExecutingTransaction
    {
      get { return IsExecutingTransaction == false; }
    }


    /// <summary>
    /// Gets the transaction requests queue.
    /// </summary>
    /// 
    public TransactionRequestQueue TransactionRequests
    {
      get { return m_transactionRequestManager.Requests; }
    }


    #endregion  // PUBLIC INTERFACE

    #region STATE-SYNCHRONIZATION


    /// <summary>
    ///   Starts a transaction when needed.
    /// </summary>
    /// 
    protected override void OnStartingOperation (string name)
    {
      // An operation started outside a transaction gets an implicit one named after the operation,
      // which this object then owns and ends itself.
      if (IsNotExecutingTransaction)
      {
        m_wasTransactionStartedInternally = true;
        BeginTransaction (name);
      }

      base.OnStartingOperation (name);
    }


    /// <summary>
    ///   Ends a transaction automatically when needed.
    /// </summary>
    /// 
    protected override void OnEndedOperation (IExecutionStatus operationStatus)
    {
      // The base runs first so IsNotExecutingOperation reflects the operation that just ended.
      base.OnEndedOperation (operationStatus);

      // auto-commit/rollback if transaction is owned by the TransactionalObject
      // (it was started internally) and an operation has just ended (thus
      // OnEndedOperation is called).

      if (m_wasTransactionStartedInternally && IsNotExecutingOperation)
      {
        // Only a succeeded result commits; on failure the scope is disposed without Complete.
        if (operationStatus.Result.HasSucceeded)
          m_currentTransaction.Complete ();

        m_currentTransaction.Dispose();
      }
    }


    #endregion  // STATE-SYNCHRONIZATION

    #region DATA MEMBERS

    TransactionScope          m_currentTransaction;
    bool                      m_wasTransactionStartedInternally;
    TransactionRequestManager m_transactionRequestManager;

    #endregion  // DATA MEMBERS
  }  // TransactionalObject
}  // Bribelio.Core.Transactions
