using System;

using Bribelio.Core;

namespace Bribelio.Instrumentation {
  /// <summary>
  /// Wraps a <see cref="ICommunicationsStatus"/> instance such that it can be exposed for read-only access.
  /// </summary>
  public class ReadOnlyCommunicationsStatus : ReadOnlyConnectionStatus, ICommunicationsStatus {

    /// <summary>
    /// Initializes a new instance around the given <paramref name="status"/>.
    /// </summary>
    /// <param name="status">The wrapped status instance.</param>
    public ReadOnlyCommunicationsStatus(ICommunicationsStatus status) : base(status) {
    }
    
    /// <summary>
    /// Gets the state of the instance.
    /// </summary>
    public CommunicationsState CommunicationsState {
      get { return this.CommunicationsStatus.CommunicationsState; }
    }

    /// <summary>
    /// Gets a value indicating whether or not the instance is communicating.
    /// </summary>
    public Boolean IsCommunicating {
      get { return this.CommunicationsStatus.IsCommunicating; }
    }
    
    /// <summary>
    /// Gets the internal status object.
    /// </summary>
    protected ICommunicationsStatus CommunicationsStatus {
      // The cast cannot fail, because the only constructor accepts an ICommunicationsStatus.
      get { return (ICommunicationsStatus) this.ConnectionStatus; }
    }
  }
}
