using System;
using System.Diagnostics.CodeAnalysis;
using System.Runtime.CompilerServices;
using Bribelio.Core;
using Bribelio.Core.Operations;
using Bribelio.Core.Transactions;

namespace Bribelio.Instrumentation
{
    /// <summary>
    /// Represents a communications connection that supports operations of some type.
    /// </summary>
    /// <remarks>
    /// <para><c>CommunicationsConnection</c>
    /// adds support for connections,
    /// opening and closing them,
    /// and querying their status.</para></remarks>
    /// <seealso cref="BinaryCommunicationsConnection"/>
    public abstract class CommunicationsConnection : TransactionalObject, IConnectionStatus, IDisposable
    {
        /// <summary>Initializes a new connection.</summary>
        /// <param name="supportsConcurrentOperations">
        /// <see langword="true"/> if the concrete connection supports
        /// sending and receiving binary I/O at the same time;
        /// <see langword="false"/> otherwise.</param>
        protected CommunicationsConnection(bool supportsConcurrentOperations)
            : base(supportsConcurrentOperations)
        {
            // The connection relays every status change under its own name, so listeners see this
            // connection as sender rather than the inner status object.
            m_status = new ConnectionStatus();
            m_status.Updated += OnUpdatedStatus;
            m_wasDisposed = false;
        }

        /// <summary>Gets the connection's name.</summary>
        public abstract string Name { get; }

        /// <summary>Occurs when the connection's status has changed.</summary>
        /// <seealso cref="StatusMessage"/>
        /// <seealso cref="Name"/>
        public event EventHandler<EventArgs> UpdatedStatus
        {
            // Synchronized on the accessors locks this instance, so adding and removing handlers
            // from different threads cannot lose a subscription.
            [MethodImpl(MethodImplOptions.Synchronized)]
            add { m_updatedStatus += value; }
            [MethodImpl(MethodImplOptions.Synchronized)]
            remove { m_updatedStatus -= value; }
        }

        /// <summary>Returns the string representation of this instance.</summary>
        /// <returns>The connection's name.</returns>
        public override string ToString()
        {
            // Name is abstract, so this returns whatever the concrete connection reports, for a
            // TCP connection its endpoint text.
            return Name;
        }

        /// <summary>Opens the connection.</summary>
        /// <returns>
        /// the operation's
        /// <see cref="ExecutionStatus{OperationResult}"/>
        /// </returns>
        /// <exception cref="ObjectDisposedException">
        /// This instance has been disposed.
        /// </exception>
        /// <exception cref="InvalidOperationException">
        /// The connection is in an invalid state and cannot be opened.
        /// </exception>
        public ExecutionStatus<OperationResult> Open()
        {
            // Each public entry point checks disposal first, then validates, so a dead socket is
            // marked broken before the concrete open logic reads the state.
            if (WasDisposed) throw new ObjectDisposedException(GetType().FullName);
            ValidateConnection();
            return OnOpen();
        }

        /// <summary>
        /// Closes the connection.
        /// Has no effect if the connection is already closed.
        /// </summary>
        /// <returns>
        /// the operation's
        /// <see cref="ExecutionStatus{OperationResult}"/>
        /// </returns>
        /// <exception cref="ObjectDisposedException">
        /// This instance has been disposed.
        /// </exception>
        public ExecutionStatus<OperationResult> Close()
        {
            // Close validates before delegating, so a connection that dropped silently is reported
            // as broken rather than as open.
            if (WasDisposed) throw new ObjectDisposedException(GetType().FullName);
            ValidateConnection();
            return OnClose();
        }

        /// <summary>Opens the connection.</summary>
        protected abstract ExecutionStatus<OperationResult> OnOpen();

        /// <summary>Closes the connection.</summary>
        protected abstract ExecutionStatus<OperationResult> OnClose();

        /// <summary>
        /// Makes sure the connection is valid.
        /// Updates the connection's status to
        /// <see cref="ConnectionState.Broken"/>
        /// if necessary.
        /// </summary>
        public abstract void ValidateConnection();

        #region Status

        /// <summary>Represents the connection's status at any given time.</summary>
        protected ConnectionStatus ConnectionStatus { get { return m_status; } }

        /// <summary>Gets the connection's current state.</summary>
        public ConnectionState ConnectionState { get { return m_status.ConnectionState; } }

        /// <summary>
        /// Gets a flag that indicates if the connection is open.
        /// </summary>
        /// <remarks>
        /// <para>This is <see langword="true"/>
        /// if the connection's
        /// <see cref="ConnectionState"/>
        /// is <see cref="ConnectionState.Open"/>;
        /// otherwise, it is <see langword="false"/>.</para>
        /// </remarks>
        public bool IsConnectionOpen { get { return m_status.IsConnectionOpen; } }

        /// <summary>
        /// Gets a flag that indicates if the connection is closed.
        /// </summary>
        /// <remarks>
        /// <para>This is <see langword="true"/>
        /// if the connection's
        /// <see cref="ConnectionState"/>
        /// is <see cref="ConnectionState.Closed"/>;
        /// otherwise, it is <see langword="false"/>.</para>
        /// </remarks>
        public bool IsConnectionClosed { get { return m_status.IsConnectionClosed; } }

        /// <summary>
        /// Gets a flag that indicates if the connection is broken.
        /// </summary>
        /// <remarks>
        /// <para>This is <see langword="true"/>
        /// if the connection's
        /// <see cref="ConnectionState"/>
        /// is <see cref="ConnectionState.Broken"/>;
        /// otherwise, it is <see langword="false"/>.</para>
        /// </remarks>
        public bool IsConnectionBroken { get { return m_status.IsConnectionBroken; } }

        /// <summary>
        /// Gets a summary of the connection's current status.
        /// </summary>
        public string StatusMessage { get { return m_status.StatusMessage; } }

        /// <summary>
        /// The handler is read once and then invoked; a handler removed between the null check and
        /// the call can still be invoked on another thread.
        /// </summary>
        private void OnUpdatedStatus(Object sender, EventArgs e) { if (m_updatedStatus != null) m_updatedStatus(this, EventArgs.Empty); }

        private EventHandler<EventArgs> m_updatedStatus;
        private ConnectionStatus m_status;
        #endregion
        #region Disposal

        /// <summary>
        /// Gets a flag that indicates if this instance has been disposed.
        /// </summary>
        public bool WasDisposed { get { return m_wasDisposed; } }

        /// <summary>
        /// Disposes of the connection.
        /// </summary>
        /// <remarks>
        /// <para>Calls <see cref="Close"/> if the <c>disposing</c>
        /// parameter is <see langword="true"/>.</para>
        /// </remarks>
        public void Dispose()
        {
            // A second call returns here, so Close runs at most once through Dispose.
            if (m_wasDisposed) return;
            Dispose(true);
            GC.SuppressFinalize(this);
        }

        /// <summary>
        /// Disposes of the connection.
        /// </summary>
        /// <remarks>
        /// <para>Calls <see cref="Close"/> if the <c>disposing</c>
        /// parameter is <see langword="true"/>.</para>
        /// </remarks>
        protected virtual void Dispose(Boolean disposing)
        {
            // Close is called only on the disposing path; from the finalizer other managed objects
            // may already be finalized and must not be touched.
            if (disposing) Close();
            // The flag is set after Close, because Close throws ObjectDisposedException once it is
            // set.
            m_wasDisposed = true;
        }

        /// <summary>
        /// Disposes of the connection.
        /// </summary>
        /// <remarks>
        /// <para>Calls <see cref="Dispose"/> if the instance has not been
        /// disposed already.</para>
        /// </remarks>
        ~CommunicationsConnection()
        {
            // The finalizer passes false, so no socket work is attempted during garbage
            // collection.
            if (!m_wasDisposed) Dispose(false);
        }

        /// <summary>
        /// Without a lock, reads and writes of this flag from different threads are not ordered
        /// against each other.
        /// </summary>
        private bool m_wasDisposed;
        #endregion
    } // class CommunicationsConnection
} // namespace Bribelio.Instrumentation
