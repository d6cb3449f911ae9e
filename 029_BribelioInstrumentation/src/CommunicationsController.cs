using System;

using Bribelio.Core;
using Bribelio.Core.Operations;

namespace Bribelio.Instrumentation {
  /// <summary>
  /// The CommunicationsController is the base class for the Controller component in the MVC design pattern (i.e.
  /// the application stack).
  /// </summary>
  public abstract class CommunicationsController : OperativeObject, ICommunicationsStatus, IDisposable {
    private CommunicationsConnection m_connection;
    private CommunicationsStatus m_status;
    private Boolean m_wasDisposed;

    /// <summary>
    /// Occurs when the status of the instance has been updated.
    /// </summary>
    public event EventHandler<EventArgs> UpdatedStatus;

    /// <summary>
    /// Initializes a new instance.
    /// </summary>
    /// <param name="supportsConcurrentOperations">A value indicating whether or not the instance supports concurrent operations.
    /// If it does not, whenever a communications operations takes off, no other commmunications operations can do so until it
    /// completes.</param>
    protected CommunicationsController(Boolean supportsConcurrentOperations) : base(supportsConcurrentOperations) {
      m_connection = null;
      m_status = new CommunicationsStatus();
      // The controller re-raises its own status updates as UpdatedStatus, with itself as the
      // sender.
      m_status.Updated += OnStatusUpdated;
      m_wasDisposed = false;
    }

    /// <summary>
    /// Gets or sets the communications connection to be used for device communication operations.
    /// </summary>
    /// <exception cref="InvalidOperationException">The Connection cannot be changed while the instance is
    /// executing any sort of operation.</exception>
    public CommunicationsConnection Connection {
      get { return m_connection; }
      protected set {
        // Swapping the connection while an operation runs would leave that operation on a
        // connection the controller no longer tracks.
        if (this.IsExecutingOperation) {
          throw new InvalidOperationException("You can change the connection while it is being used.");
        }

        // Assigning the same instance again is a no-op, so the handler is never subscribed twice.
        if (Object.ReferenceEquals(m_connection, value)) return;
        
        if (m_connection != null) {
          // The old connection is unsubscribed first, so its later status changes no longer reach
          // this controller.
          m_connection.UpdatedStatus -= OnUpdatedConnectionStatus;
        }

        m_connection = value;

        if (m_connection != null) {
          m_connection.UpdatedStatus += OnUpdatedConnectionStatus;
        }

        if (m_connection != null) {
          // The status is refreshed right away, so it reflects the new connection without waiting
          // for that connection's next event; null reads as Closed.
          this.Status.Update(m_connection);
        }
        else {
          this.Status.UpdateState(ConnectionState.Closed, String.Empty);
        }
      }
    }

    /// <summary>
    /// Gets the internal status object.
    /// </summary>
    protected CommunicationsStatus Status {
      get { return m_status; }
    }

    /// <summary>
    /// Gets the state of the connection.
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
    /// Gets the state of the controller.
    /// </summary>
    public CommunicationsState CommunicationsState {
      get { return m_status.CommunicationsState; }
    }

    /// <summary>
    /// Gets a value indicating whether or not the instance is communicating.
    /// </summary>
    public Boolean IsCommunicating {
      get { return m_status.IsCommunicating; }
    }

    /// <summary>
    /// Gets an optiona status message.
    /// </summary>
    public String StatusMessage {
      get { return m_status.StatusMessage; }
    }

    private void OnStatusUpdated(object sender, EventArgs e) {
      if (UpdatedStatus != null) {
        UpdatedStatus(this, EventArgs.Empty);
      }
    }

    private void OnUpdatedConnectionStatus(object sender, EventArgs e) {
      this.Status.Update(m_connection);
    }

    /// <summary>
    /// Called when starting an asynchronous operation.
    /// </summary>
    /// <param name="name">The name of the operation being executed.</param>
    protected override void OnStartingOperation(String name) {
      // The status becomes Active before the base class runs, so listeners see the operation name
      // as the status message.
      this.Status.UpdateState(CommunicationsState.Active, name);
      base.OnStartingOperation(name);
    }

    /// <summary>
    /// Called when an operation has ended.
    /// </summary>
    /// <param name="operationStatus">The status of the asynchronous operation.</param>
    protected override void OnEndedOperation(IExecutionStatus operationStatus) {
      this.Status.UpdateState(CommunicationsState.Idle, String.Empty);
      base.OnEndedOperation(operationStatus);
    }

    #region Dispose pattern methods

    /// <summary>
    /// Gets a value indicating whether or not the object has been disposed.
    /// </summary>
    public Boolean WasDisposed {
      get { return m_wasDisposed; }
    }

    /// <summary>
    /// Called to dispose the instance.
    /// </summary>
    public void Dispose() {
      // A second Dispose does nothing, so the unsubscribe runs only once.
      if (m_wasDisposed) return;

      Dispose(true);
      GC.SuppressFinalize(this);
    }

    /// <summary>
    /// Called to dispose the instance.
    /// </summary>
    /// <param name="disposing">Indicates whether or not the instance is being disposed of.</param>
    protected virtual void Dispose(Boolean disposing) {
      // Only the explicit dispose path touches the connection; from the finalizer, other managed
      // objects may already have been finalized.
      if (disposing && m_connection != null) {
        m_connection.UpdatedStatus -= OnUpdatedConnectionStatus;
      }

      m_wasDisposed = true;
    }

    /// <summary>
    /// Called when the garbage collector finalizes the instance.
    /// </summary>
    ~CommunicationsController() {
      if (! m_wasDisposed) Dispose(false);
    }

    #endregion
  }
}
