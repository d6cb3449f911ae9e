using System;

namespace Bribelio.Core.Transactions
{
  /// <summary>
  ///   Manages transaction requests for a <see cref="ITransactionalObject"/>.
  /// </summary>
  /// 
  /// <threadsafety instance="false" static="true"/>
  /// 
  public class TransactionRequestManager
  {
    #region PUBLIC INTERFACE

    /// <summary>
    ///   Creates a new instance of the <see cref="TransactionRequestManager"/> class.
    /// </summary>
    /// 
    /// <param name="transactionalObject">
    ///   Used to synchronize states.
    /// </param>
    /// 
    /// <exception cref="System.ArgumentNullException">
    ///   <para>If <paramref name="transactionalObject"/> is a null reference.</para>
    /// </exception>
    /// 
    public TransactionRequestManager (ITransactionalObject transactionalObject)
    {
      if (transactionalObject == null)
        throw new ArgumentNullException ("transactionalObject");

      m_transactionalObject = transactionalObject;
      m_requestQueue        = new TransactionRequestQueue();
      m_isAcceptingRequests = false;

      m_transactionalObject.EndedTransaction  += OnEndedTransaction;
      m_requestQueue.AddedItem                += OnRequestQueueAddedItem;
    }


    /// <summary>
    ///   Gets the transactional object managed by the <see cref="TransactionRequestManager"/>.
    /// </summary>
    /// 
    public ITransactionalObject TransactionalObject
    {
      get { return m_transactionalObject; }
    }


    /// <summary>
    ///   Gets the queue of transaction requests waiting to be handled.
    /// </summary>
    /// 
    public TransactionRequestQueue Requests
    {
      get { return m_requestQueue; }
    }

    #endregion  // PUBLIC INTERFACE

    #region IMPLEMENTATION

    /// <summary>
    ///   Accepts the next pending request.
    /// </summary>
    /// 
    public void AcceptNextRequest()
    {
      // Re-entrancy guard: a request that enqueues more items, or ends a transaction, calls back
      // here and must not start a nested drain loop.
      if (m_isAcceptingRequests)
        return;

      if (m_transactionalObject.IsExecutingTransaction)
        return;

      m_isAcceptingRequests = true;

      try
      {
        // The loop stops as soon as a request has started a transaction; the remaining items wait
        // for the EndedTransaction callback.
        while ( m_requestQueue.Count > 0 &&
                m_transactionalObject.IsNotExecutingTransaction )
        {
          var acceptRequest = m_requestQueue.Dequeue();

          // Null entries are dequeued and skipped.
          if (acceptRequest != null)
            acceptRequest();
        }
      }
      finally
      {
        // Cleared in finally so an exception from a request does not leave the manager permanently
        // refusing to accept.
        m_isAcceptingRequests = false;
      }
    }


    private void OnRequestQueueAddedItem (object sender, TransactionRequestEventArgs e)
    {
      AcceptNextRequest();
    }


    private void OnEndedTransaction (object sender, EventArgs e)
    {
      AcceptNextRequest();
    }

    #endregion  // IMPLEMENTATION

    #region DATA MEMBERS

    private ITransactionalObject  m_transactionalObject;
    private TransactionRequestQueue m_requestQueue;
    private bool                  m_isAcceptingRequests;

    #endregion  // DATA MEMBERS
  }  // TransactionRequestManager
}  // Bribelio.Core.Transactions
