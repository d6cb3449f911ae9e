using System;

namespace Bribelio.Core.Transactions
{
  /// <summary>
  /// Event data carrying a queued transaction request.
  /// </summary>
  public class TransactionRequestEventArgs : EventArgs
  {
    public TransactionRequestEventArgs(TransactionRequestAcceptedHandler request)
    {
      m_request = request;
    }

    public TransactionRequestAcceptedHandler Request
    {
      get { return m_request; }
    }

    private TransactionRequestAcceptedHandler m_request;
  }
}
