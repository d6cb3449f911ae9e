using System;
using System.Collections.Generic;
using System.Diagnostics.CodeAnalysis;

namespace Bribelio.Core.Transactions
{
  /// <summary>
  /// First-in, first-out queue of transaction requests; AddedItem is raised after each Enqueue,
  /// so a listener may accept the request at once.
  /// </summary>
  [SuppressMessage("Microsoft.Naming", "CA1711:IdentifiersShouldNotHaveIncorrectSuffix")]
  public class TransactionRequestQueue
  {
    public event EventHandler<TransactionRequestEventArgs> AddedItem;

    public TransactionRequestQueue()
    {
      m_requests = new Queue<TransactionRequestAcceptedHandler>();
    }

    public int Count
    {
      get { return m_requests.Count; }
    }

    public void Enqueue(TransactionRequestAcceptedHandler request)
    {
      m_requests.Enqueue(request);
      if (AddedItem != null)
      {
        AddedItem(this, new TransactionRequestEventArgs(request));
      }
    }

    public TransactionRequestAcceptedHandler Dequeue()
    {
      return m_requests.Dequeue();
    }

    private Queue<TransactionRequestAcceptedHandler> m_requests;
  }
}
