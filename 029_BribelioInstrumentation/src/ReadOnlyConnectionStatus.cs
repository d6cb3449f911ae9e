using System;

using Bribelio.Core;

namespace Bribelio.Instrumentation {
  /// <summary>
  /// Wraps a <see cref="IConnectionStatus"/> instance such that it can be exposed for read-only access.
  /// </summary>
  public class ReadOnlyConnectionStatus : IConnectionStatus {
    /// <summary>
    /// A reference is kept, not a copy, so reads always show the live state of the wrapped object.
    /// </summary>
    private IConnectionStatus m_status;

    /// <summary>
    /// Initializes a new instance around the given <paramref name="status"/>.
    /// </summary>
    /// <param name="status">The wrapped status instance.</param>
    /// <exception cref="ArgumentNullException">The given <paramref name="status"/> cannot be null.</exception>
    public ReadOnlyConnectionStatus(IConnectionStatus status) {
      if (status == null) throw new ArgumentNullException("status");
      m_status = status;
    }
    
    /// <summary>
    /// Gets the connection state.
    /// </summary>
    public ConnectionState ConnectionState {
      get { return m_status.ConnectionState; }
    }

    /// <summary>
    /// Gets a value indicating whether or not the connection is open.
    /// </summary>
    public Boolean IsConnectionOpen {
      get { return m_status.IsConnectionOpen; }
    }

    /// <summary>
    /// Gets a value indicating whether or not the connection is closed.
    /// </summary>
    public Boolean IsConnectionClosed {
      get { return m_status.IsConnectionClosed; }
    }

    /// <summary>
    /// Gets a value indicating whether or not the connection is broken.
    /// </summary>
    public Boolean IsConnectionBroken {
      get { return m_status.IsConnectionBroken; }
    }

    /// <summary>
    /// Gets an optional status message.
    /// </summary>
    public String StatusMessage {
      get { return m_status.StatusMessage; }
    }

    /// <summary>
    /// Gets the value of the <see cref="StatusMessage"/> property.
    /// </summary>
    /// <returns>A string representation of the instance.</returns>
    public override string ToString() {
      // The result can be null if the wrapped status gives null.
      return m_status.StatusMessage;
    }
    
    /// <summary>
    /// Gets the internal connection status object.
    /// </summary>
    protected IConnectionStatus ConnectionStatus {
      get { return m_status; }
    }
  }
}
