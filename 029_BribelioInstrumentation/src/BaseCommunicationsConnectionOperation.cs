using System;

using Bribelio.Core;
using Bribelio.Core.Operations;

namespace Bribelio.Instrumentation {
  /// <summary>
  /// Base class for all communication operation objects that communicate via a <see cref="CommunicationsConnection"/>
  /// instance.
  /// </summary>
  public abstract class BaseCommunicationsConnectionOperation<TResult> : Operation<TResult> where TResult : OperationResult, new() {
    private CommunicationsConnection m_connection;

    /// <summary>
    /// Initializes a new instance.
    /// </summary>
    /// <param name="name">The name of the instance.</param>
    protected BaseCommunicationsConnectionOperation(String name) : base(name) {
      m_connection = null;
    }

    /// <summary>
    /// Gets or sets the communications connection to execute operations against.
    /// </summary>
    /// <exception cref="InvalidOperationException">The connection cannot be changed while the operation is
    /// being executed.</exception>
    /// <exception cref="ArgumentNullException">The given <paramref name="value"/> cannot be null.</exception>
    public CommunicationsConnection Connection {
      get { return m_connection; }
      set {
        // Changing the connection in the middle of a run would split one execution across two
        // connections.
        if (this.IsExecuting) {
          throw new InvalidOperationException("You cannot change the Connection while the operation is in the middle of execution.");
        }
        // Null is refused, so once the connection is set it can never go back to unassigned; the
        // null check in OnExecute only covers a connection that was never set.
        if (value == null) throw new ArgumentNullException("value");
        m_connection = value;
      }
    }
  }
}
