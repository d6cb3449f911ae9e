using System;
using System.Diagnostics.CodeAnalysis;

namespace Bribelio.Core.Transactions
{
  /// <summary>
  ///   Holds a transaction while it is open. <see cref="Complete"/> marks its work as done;
  ///   disposing the scope ends the transaction, completed or not.
  /// </summary>
  /// 
  /// <threadsafety static="true" instance="false"/>
  /// 
  [SuppressMessage("Microsoft.Design", "CA1063:ImplementIDisposableCorrectly")]
  public sealed class TransactionScope : IDisposable
  {
    /// <summary>
    ///   Raised when the transaction has ended.
    /// </summary>
    /// 
    public event EventHandler<EventArgs> Ended;

    #region PUBLIC INTERFACE

    /// <summary>
    ///   Creates and opens a new transaction scope.
    /// </summary>
    /// 
    public TransactionScope (string name)
    {
      if (name == null)
        name = string.Empty;

      m_name         = name;
      m_wasCompleted = false;
      m_wasDisposed  = false;
    }


    /// <summary>
    ///   Gets the transaction's name.
    /// </summary>
    /// 
    public string Name
    {
      get { return m_name; }
    }


    /// <summary>
    ///   Gets a value indicating whether the transaction is still open.
    /// </summary>
    /// 
    public bool IsExecuting
    {
      get { return m_wasDisposed == false; }
    }


    /// <summary>
    ///   Gets a value indicating whether the transaction has ended.
    /// </summary>
    /// 
    public bool HasEnded
    {
      get { return m_wasDisposed; }
    }


    /// <summary>
    ///   Gets a value indicating whether <see cref="Complete"/> was called.
    /// </summary>
    /// 
    public bool WasCompleted
    {
      get { return m_wasCompleted; }
    }


    /// <summary>
    ///   Marks the transaction's work as done.
    /// </summary>
    /// 
    /// <exception cref="ObjectDisposedException">
    ///   <para>If the transaction has already ended.</para>
    /// </exception>
    /// 
    public void Complete()
    {
      if (m_wasDisposed)
        throw new ObjectDisposedException (GetType().FullName);

      m_wasCompleted = true;
    }


    /// <summary>
    ///   Ends the transaction; only the first call raises <see cref="Ended"/>.
    /// </summary>
    /// 
    public void Dispose()
    {
      if (m_wasDisposed)
        return;

      m_wasDisposed = true;

      if (Ended != null)
        Ended (this, EventArgs.Empty);
    }


    /// <summary>
    ///   Returns the transaction's <see cref="Name">name</see>.
    /// </summary>
    /// 
    public override string ToString()
    {
      return m_name;
    }

    #endregion  // PUBLIC INTERFACE

    #region DATA MEMBERS

    private string m_name;
    private bool   m_wasCompleted;
    private bool   m_wasDisposed;

    #endregion  // DATA MEMBERS
  }  // TransactionScope
}  // Bribelio.Core.Transactions
