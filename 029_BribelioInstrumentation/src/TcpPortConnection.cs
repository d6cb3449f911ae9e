/*
 * Provides a TCP connection that can connect to a configured endpoint or accept one pending client
 * from a listener, then send, drain and receive bytes through a socket. Each operation opens a
 * named execution scope with BeginOperation, starts an asynchronous socket call and stores its
 * IAsyncResult in the scope's Tag. PollExecution later looks at LastOperationScope.Name to pick
 * the matching Finish method, or feeds the input processor for receives. The sockets, the endpoint
 * and the current scope are shared by all of these steps. The constructor's flag decides whether
 * each operation is polled once (the caller keeps polling) or polled in a loop until it ends.
 */
using System;
using System.Net;
using System.Net.Sockets;
using System.Diagnostics.CodeAnalysis;
using Bribelio.Core;
using Bribelio.Core.Operations;
using Bribelio.Core.Transactions;
using Bribelio.Instrumentation;

namespace Bribelio.Instrumentation
{
    /// <summary>
    /// TCP port connection
    /// </summary>
    public class TcpPortConnection : BinaryCommunicationsConnection
    {
        /// <summary>
        /// Gets the name of the connection's open-using operation.
        /// </summary>
        protected const String OpenUsingOperationName = "Open Requested Network Connection";

        #region Construction and Destruction
        /// <summary>Initializes a new instance of this class.</summary>
        public TcpPortConnection() : this(false)
        {
        }

        /// <summary>Initializes a new instance of this class.</summary>
        /// <param name="supportsNonBlockingOperations">
        /// Does the concrete connection supports non-blocking
        /// operations, i.e. receiving input asynchronously?
        /// </param>
        protected TcpPortConnection(Boolean supportsNonBlockingOperations)
            : base(false)
        {
            // No socket exists until an open succeeds; the Finish methods and ValidateConnection
            // treat a null m_socket as "nothing connected".
            m_socket = null;
            m_serverSocket = null;
            // Default endpoint is the loopback address on port 502; ChangeSettings or OpenFrom can
            // replace it before opening.
            m_settings = new IPEndPoint(IPAddress.Loopback, 502);
            // Stored separately from the base constructor argument; only this field chooses
            // between PollExecution and PollExecutionUntilEnded after each operation starts.
            m_supportsNonBlockingOperations = supportsNonBlockingOperations;
        }
        #endregion
        #region CommunicationsConnection

        /// <summary>
        /// Gets the connection's name.
        /// </summary>
        public override String Name { get { return m_settings.ToString(); } }

        #endregion
        #region Settings

        /// <summary>
        /// Gets the IP Address.
        /// </summary>
        public IPAddress Address { get { return m_settings.Address; } }

        /// <summary>
        /// Gets the Address Family.
        /// </summary>
        public AddressFamily AddressFamily { get { return m_settings.AddressFamily; } }

        /// <summary>
        /// Gets the Port number.
        /// </summary>
        public Int32 Port { get { return m_settings.Port; } }

        ///<summary>Changes the connection's settings.</summary>
        /// <exception cref="InvalidOperationException">
        /// The connection is open.
        /// </exception>
        public void ChangeSettings(IPEndPoint settings)
        {
            // A null argument is rejected before the open check, so it fails the same way whatever
            // the connection state is.
            if (settings == null) throw new ArgumentNullException("settings");
            if (base.IsConnectionOpen) throw new InvalidOperationException("You cannot change the connection's settings while it is open.");
            // The existing endpoint object is updated in place rather than replaced, so Name,
            // Address and Port reflect the new values at once.
            m_settings.Address = settings.Address;
            m_settings.Port = settings.Port;
        }
        #endregion
        #region Open and Close

        /// <summary>
        /// Opens an outbound connection asynchronously; the scope is handed to BeginConnect as its
        /// state and its Tag is later read by FinishOpening through PollExecution.
        /// </summary>
        [SuppressMessage("Microsoft.Design", "CA1031:DoNotCatchGeneralExceptionTypes")]
        protected override ExecutionStatus<OperationResult> OnOpen()
        {
            ExecutionScope<OperationResult> scope = BeginOperation<OperationResult>(OpenOperationName);

            // A Closed or Broken connection is opened; any other state is reported as already open.
            if (base.IsConnectionClosed || base.IsConnectionBroken)
            {
                // The state is set to Opening before the socket exists, so status listeners see
                // the attempt even if socket creation throws.
                ConnectionStatus.UpdateState(ConnectionState.Opening, String.Format(ResourceServices.LocalCulture, Strings.NetworkConnectionOpening, Name));
                try
                {
                    // The socket is always created for IPv4 stream TCP, whatever the address
                    // family of m_settings is.
                    m_socket = new Socket(AddressFamily.InterNetwork, SocketType.Stream, ProtocolType.Tcp);
                    scope.Tag = m_socket.BeginConnect(m_settings, null, scope);
                }
                catch( Exception x )
                {
                    // A failure here leaves no usable socket: it is closed best-effort, dropped,
                    // the connection is marked broken, and the scope ends with a failed result.
                    if( m_socket != null )
                    {
                        try { m_socket.Close(); }
                        catch { }
                        m_socket = null;
                    }
                    this.ConnectionStatus.UpdateAsBroken(x.Message);
                    scope.Result = OperationResults.FailedWith(x.Message);
                    scope.Dispose();
                }
                // Tag is assigned only when BeginConnect returns, so polling is skipped after a
                // failure handled by the catch above.
                if (scope.Tag != null)
                {
                    if( m_supportsNonBlockingOperations ) PollExecution();
                    else /*synchronous*/ PollExecutionUntilEnded();
                }
            }
            else
            {
                // Any state other than Closed or Broken (for example Open or Opening) is reported
                // as success without touching the socket.
                scope.Result = OperationResults.SucceededWith(String.Format(ResourceServices.LocalCulture, Strings.NetworkConnectionAlreadyOpen, Name));
                scope.Dispose();
            }
            return scope.Status;
        }

        /// <summary>
        /// Completes the asynchronous request for
        /// <see cref="OnOpen"/>.
        /// Called by <see cref="PollExecution"/>.
        /// </summary>
        [SuppressMessage            ("Microsoft.Design", "CA1031:DoNotCatchGeneralExceptionTypes")]
        private void FinishOpening()
        {
            // Reached only from PollExecution once the connect's IAsyncResult is completed; these
            // checks make sure the pending scope really is the open operation.
            if( m_socket == null ) throw new InvalidOperationException();

            ExecutionScope<OperationResult> scope = LastOperationScope as ExecutionScope<OperationResult>;
            if( scope == null || scope.Name != OpenOperationName ) throw new InvalidOperationException();

            try
            {
                // EndConnect rethrows any connect error, which sends control to the catch below
                // and leaves the connection Broken.
                m_socket.EndConnect( scope.Tag as IAsyncResult );
                ConnectionStatus.UpdateState(ConnectionState.Open, String.Format(ResourceServices.LocalCulture, Strings.NetworkConnectionIsOpen, Name));
                scope.Result = OperationResults.Succeeded;
            }
            catch( Exception x )
            {
                if( m_socket != null )
                {
                    // The socket is closed only if it reports itself connected; in every case the
                    // field is cleared.
                    if (m_socket.Connected) m_socket.Close();
                    m_socket = null;
                }
                this.ConnectionStatus.UpdateAsBroken(x.Message);
                scope.Result = OperationResults.FailedWith( x.Message );
            }
        }

        ///<summary>Opens the connection from a <see cref="TcpListener"/>.</summary>
        [SuppressMessage("Microsoft.Design", "CA1031:DoNotCatchGeneralExceptionTypes")]
        public ExecutionStatus<OperationResult> OpenFrom(TcpListener listener)
        {
            // Checks run in order: disposed, null listener, then ValidateConnection, which may
            // turn a dead socket into Broken before the open check.
            if (WasDisposed) throw new ObjectDisposedException(GetType().FullName);
            if (listener == null) throw new ArgumentNullException("listener");
            ValidateConnection();
            if (IsConnectionOpen) throw new InvalidOperationException("Connection is already open.");

            ExecutionScope<OperationResult> scope = BeginOperation<OperationResult>(OpenUsingOperationName);

            try
            {
                // BeginAccept is started only when a client is already waiting, so the accept
                // completes on that queued request; with nothing pending the call fails without
                // changing state.
                if (listener.Pending())
                {
                    ConnectionStatus.UpdateState(ConnectionState.Opening, String.Format(ResourceServices.LocalCulture, Strings.NetworkConnectionOpening, Name));
                    // The listener's own socket is kept only until the accept finishes;
                    // FinishOpeningFromServer clears it on both success and failure.
                    m_serverSocket = listener.Server;
                    scope.Tag = m_serverSocket.BeginAccept(null, scope);
                } 
                else 
                {
                    scope.Result = OperationResults.FailedWith("There is no pending network connection request to open.");
                    scope.Dispose();
                }
            }
            catch( Exception x )
            {
                m_serverSocket = null;
                this.ConnectionStatus.UpdateAsBroken(x.Message);
                scope.Result = OperationResults.FailedWith(x.Message);
                scope.Dispose();
            }
            // The disposed check also stops polling on the no-pending-request branch, where the
            // scope was disposed.
            if (!scope.WasDisposed && scope.Tag != null)
            {
                if( m_supportsNonBlockingOperations ) PollExecution();
                else /*synchronous*/ PollExecutionUntilEnded();
            }
            return scope.Status;
        }

        /// <summary>
        /// Completes the asynchronous request for
        /// <see cref="OpenFrom"/>.
        /// Called by <see cref="PollExecution"/>.
        /// </summary>
        [SuppressMessage("Microsoft.Design", "CA1031:DoNotCatchGeneralExceptionTypes")]
        private void FinishOpeningFromServer()
        {
            // Reached from PollExecution once the accept's IAsyncResult is completed.
            if( m_serverSocket == null ) throw new InvalidOperationException();

            ExecutionScope<OperationResult> scope = LastOperationScope as ExecutionScope<OperationResult>;
            if (scope == null || scope.Name != OpenUsingOperationName) throw new InvalidOperationException();
            try
            {
                // EndAccept returns a new socket for the client; it becomes m_socket while the
                // listener socket stays with its listener.
                m_socket = m_serverSocket.EndAccept(scope.Tag as IAsyncResult);
                // The endpoint is replaced by the peer's address and port, so Name and the status
                // messages identify the accepted client.
                m_settings = m_socket.RemoteEndPoint as System.Net.IPEndPoint;
                m_serverSocket = null;
                ConnectionStatus.UpdateState(ConnectionState.Open, String.Format(ResourceServices.LocalCulture, Strings.NetworkConnectionIsOpen, Name));
                scope.Result = OperationResults.Succeeded;
            }
            catch (Exception x)
            {
                m_serverSocket = null;
                if (m_socket != null)
                {
                    if (m_socket.Connected) m_socket.Close();
                    m_socket = null;
                }
                this.ConnectionStatus.UpdateAsBroken(x.Message);
                scope.Result = OperationResults.FailedWith(x.Message);
            }
        }

        /// <summary>
        /// Closes only an Open connection: Shutdown stops both directions, then an asynchronous
        /// disconnect is started and finished by FinishClosing.
        /// </summary>
        [SuppressMessage("Microsoft.Design", "CA1031:DoNotCatchGeneralExceptionTypes")]
        protected override ExecutionStatus<OperationResult> OnClose()
        {
            ExecutionScope<OperationResult> scope = BeginOperation<OperationResult>(CloseOperationName);

            if (base.IsConnectionOpen)
            {
                // The state becomes Closing before any socket call, so a failure below moves it
                // from Closing to Broken.
                ConnectionStatus.UpdateState(ConnectionState.Closing, String.Format(ResourceServices.LocalCulture, Strings.NetworkConnectionClosing, Name));
                try
                {
                    m_socket.Shutdown(SocketShutdown.Both);       
                    // Passing false to BeginDisconnect means the socket is not kept for reuse;
                    // FinishClosing closes it anyway.
                    scope.Tag = m_socket.BeginDisconnect(false, null, scope);
                }
                catch( Exception x )
                {
                    m_socket = null;
                    this.ConnectionStatus.UpdateAsBroken(x.Message);
                    scope.Result = OperationResults.FailedWith(x.Message);
                    scope.Dispose();
                }
                if (scope.Tag != null)
                {
                    if( m_supportsNonBlockingOperations ) PollExecution();
                    else /*synchronous*/ PollExecutionUntilEnded();
                }
            }
            else
            {
                // Closed, Broken, Opening or Closing connections are all reported as already
                // closed, which also lets Dispose call Close more than once.
                scope.Result = OperationResults.SucceededWith(String.Format(ResourceServices.LocalCulture, Strings.NetworkConnectionAlreadyClosed, Name));
                scope.Dispose();
            }
            return scope.Status;
        }

        /// <summary>
        /// Completes the disconnect, releases the socket and only then sets the Closed state.
        /// </summary>
        [SuppressMessage("Microsoft.Design", "CA1031:DoNotCatchGeneralExceptionTypes")]
        private void FinishClosing()
        {
            if( m_socket == null ) throw new InvalidOperationException();

            ExecutionScope<OperationResult> scope = LastOperationScope as ExecutionScope<OperationResult>;
            if( scope == null || scope.Name != CloseOperationName ) throw new InvalidOperationException();

            try
            {
                m_socket.EndDisconnect( scope.Tag as IAsyncResult );
                m_socket.Close();
                m_socket = null;
                ConnectionStatus.UpdateState(ConnectionState.Closed, String.Format(ResourceServices.LocalCulture, Strings.NetworkConnectionClosed, Name));
                scope.Result = OperationResults.Succeeded;
            }
            catch( Exception x )
            {
                m_socket = null;
                this.ConnectionStatus.UpdateAsBroken(x.Message);
                scope.Result = OperationResults.FailedWith(x.Message);
            }
        }
        #endregion
        #region Sending Input

        /// <summary>
        /// Called before every public operation and on each receive poll; it detects a socket the
        /// system no longer reports as connected and marks the connection Broken.
        /// </summary>
        [SuppressMessage("Microsoft.Design", "CA1031:DoNotCatchGeneralExceptionTypes")]
        public override void ValidateConnection()
        {
            // A null socket is not treated as broken, so a closed or never-opened connection keeps
            // its current state.
            Boolean wasBroken = false;
            if( m_socket != null )
            {
                if (!m_socket.Connected)
                {
                    wasBroken = true;
                }
            }
            if (wasBroken)
            {
                try { m_socket.Close(); }
                catch { }
                m_socket = null;
                this.ConnectionStatus.UpdateAsBroken(String.Format(ResourceServices.LocalCulture, Strings.NetworkConnectionWasBroken, Name));
            }
        }

       /// <summary>
       /// Sends the whole buffer in one BeginSend; the public Send has already rejected null and
       /// empty buffers.
       /// </summary>
       [SuppressMessage("Microsoft.Design", "CA1031:DoNotCatchGeneralExceptionTypes")]
        protected override ExecutionStatus<CommunicationsResult> OnSend(Byte[] buffer)
        {
            ExecutionScope<CommunicationsResult> scope = BeginOperation<CommunicationsResult>(SendOperationName);

            // When the connection is not open, the send fails at once with ConnectionDown and the
            // current status message, without using the socket.
            if( IsConnectionOpen )
            {
                try 
                { 
                    scope.Tag = m_socket.BeginSend(buffer,
                                                   0,
                                                   buffer.Length,
                                                   SocketFlags.None,
                                                   null,
                                                   scope); }
                catch( Exception x )
                {
                    // A send that fails to start drops the socket and marks the connection Broken,
                    // so later operations see it as down.
                    try { m_socket.Close(); }
                    catch { }
                    m_socket = null;
                    this.ConnectionStatus.UpdateAsBroken(x.Message);
                    scope.Result = new CommunicationsResult(CommunicationsError.ConnectionDown, x.Message);
                    scope.Dispose();
                }
                if( scope.Tag != null )
                {
                    if ( m_supportsNonBlockingOperations ) PollExecution();
                    else /*synchronous*/ PollExecutionUntilEnded();
                }
            }
            else
            {
                scope.Result = new CommunicationsResult(CommunicationsError.ConnectionDown, StatusMessage);
                scope.Dispose();
            }
            return scope.Status;
        }

        /// <summary>
        /// Completes the asynchronous request for
        /// <see cref="OnSend"/>.
        /// Called by <see cref="PollExecution"/>.
        /// </summary>
        [SuppressMessage("Microsoft.Design", "CA1031:DoNotCatchGeneralExceptionTypes")]
        private void FinishSending()
        {
            // Reached from PollExecution once the send's IAsyncResult is completed; EndSend
            // surfaces any socket error.
            if( m_socket == null ) throw new InvalidOperationException();

            ExecutionScope<CommunicationsResult> scope = LastOperationScope as ExecutionScope<CommunicationsResult>;
            if( scope == null || scope.Name != SendOperationName ) throw new InvalidOperationException();

            try
            {
                m_socket.EndSend( scope.Tag as IAsyncResult );
                // Success carries CommunicationsError.None and an empty message.
                scope.Result = new CommunicationsResult(CommunicationsError.None, String.Empty);
            }
            catch( Exception x )
            {
                 try { m_socket.Close(); }
                catch { }
                m_socket = null;
                this.ConnectionStatus.UpdateAsBroken(x.Message);
                scope.Result = new CommunicationsResult(CommunicationsError.ConnectionDown, x.Message);
            }
        }

        /// <summary>
        /// Clears the input from the last invocation of
        /// <see cref="ReceiveInput"/>.
        /// </summary>
        [SuppressMessage("Microsoft.Design", "CA1031:DoNotCatchGeneralExceptionTypes")]
        protected override ExecutionStatus<OperationResult> OnClearInput()
        {
            // Runs synchronously: it reads and discards what is buffered now and always ends its
            // scope in the finally block.
            ExecutionScope<OperationResult> scope = BeginOperation<OperationResult>(ClearInputOperationName);
            try
            {
                if( IsConnectionOpen )
                {
                    // For example, with 12 bytes available a 12-byte buffer is read and dropped;
                    // bytes that arrive after Available is read are not cleared.
                    if( m_socket.Available > 0 )
                    {
                        Byte[] buffer = new Byte[m_socket.Available];
                        m_socket.Receive(buffer, 0, buffer.Length, SocketFlags.None);
                    }
                    scope.Result = OperationResults.Succeeded;
                }
                else
                {
                    // A connection that is not open reports failure with its status message rather
                    // than throwing.
                    scope.Result = OperationResults.FailedWith(StatusMessage);
                }
            }
            catch( Exception x )
            {
                try { m_socket.Close(); }
                catch { }
                m_socket = null;
                this.ConnectionStatus.UpdateAsBroken(x.Message);
                scope.Result = OperationResults.FailedWith(x.Message);
            }
            finally
            {
                 scope.Dispose();
            }
             return scope.Status;
        }

        /// <summary>
        /// Any exception while checking Available is swallowed and reported as no input; the
        /// connection state is not changed here.
        /// </summary>
        [SuppressMessage            ("Microsoft.Design", "CA1031:DoNotCatchGeneralExceptionTypes")]
        protected override Boolean OnHasInput()
        {
            try
            {
                if( IsConnectionOpen && (m_socket.Available > 0) ) return true;
            }
            catch
            {
            }

            return false;
        }

        /// <summary>
        /// Starts the input processor and leaves the work to PollExecution, which calls
        /// FetchAndProcessInput each time the scope is still running.
        /// </summary>
        protected override ExecutionStatus<ReceiveBinaryInputResult> OnReceiveInput()
        {
            ExecutionScope<ReceiveBinaryInputResult> scope = BeginOperation<ReceiveBinaryInputResult>(ReceiveInputOperationName);
            InputProcessor.Start();
            if( m_supportsNonBlockingOperations ) PollExecution();
            else /*synchronous*/ PollExecutionUntilEnded();
            return scope.Status;
        }

        [SuppressMessage("Microsoft.Design", "CA1031:DoNotCatchGeneralExceptionTypes")]
        private void FetchAndProcessInput()
        {
            // One call performs one receive step; the scope stays open until the processor stops,
            // so later polls keep reading.
            ExecutionScope<ReceiveBinaryInputResult> scope = LastOperationScope as ExecutionScope<ReceiveBinaryInputResult>;
            if( scope == null || scope.Name != ReceiveInputOperationName ) throw new InvalidOperationException();

            try
            {
                // Validation on each step lets a peer that went away turn the connection Broken
                // while a receive is in progress.
                ValidateConnection();
                if(IsConnectionClosed) 
                {
                    // A closed connection stops the processor with ConnectionDown and the current
                    // status text, which become the scope's result below.
                    InputProcessor.Error = CommunicationsError.ConnectionDown;
                    InputProcessor.StatusMessage = StatusMessage;
                    InputProcessor.Stop();
                }
                else if( m_socket.Available <= 0 )
                {
                    // With nothing buffered the processor is still called without bytes, so it
                    // gets a turn on every poll.
                    InputProcessor.Process();
                }
                else 
                {
                    // All bytes buffered at this moment are read as one chunk; for example, 7
                    // available bytes produce a 7-byte array passed to Process.
                    Byte[] buffer = new Byte[m_socket.Available];
                    m_socket.Receive(buffer, 0, buffer.Length, SocketFlags.None);
                    InputProcessor.Process(buffer);
                }
            }
            catch( Exception x )
            {
                // Any socket error drops the socket, marks the connection Broken and stops the
                // processor with the exception message.
                try { m_socket.Close(); }
                catch { }
                m_socket = null;
                this.ConnectionStatus.UpdateAsBroken(x.Message);
                InputProcessor.Error = CommunicationsError.ConnectionDown;
                InputProcessor.StatusMessage = x.Message;
                InputProcessor.Stop();
            }

            // Finish up if needed.

            if (InputProcessor.HasStopped)
            {
                // The result is built only once the processor has stopped; until then the
                // operation keeps executing.
                scope.Result = InputProcessor.ToResult();
                scope.Dispose();
            }
        }

        ///<summary>
        ///Poll Execution until Ended.
        ///May BLOCK forever!!
        ///</summary>
        protected void PollExecutionUntilEnded()
        {
            // Checks every 10 milliseconds; each pass may finish the operation through
            // PollExecution.
            while (IsExecutingOperation)
            {
                System.Threading.Thread.Sleep(10);
                PollExecution();
            }
        }

        ///<summary>
        ///Polls the current operation and completes it when it is ready.
        ///</summary>
        protected void PollExecution()
        {
            // Does nothing when no operation is executing, so calling it extra times is harmless.
            if( IsNotExecutingOperation ) return;
            if( LastOperationScope == null ) return;

            // Receives have no IAsyncResult; they are handled before the Tag check and advance one
            // step per call.
            if (LastOperationScope.Name == ReceiveInputOperationName)
            {
                FetchAndProcessInput();
                return;
            }


            // Other operations are finished only once their asynchronous call reports completion;
            // until then this call returns without change.
            IAsyncResult result = LastOperationScope.Tag as IAsyncResult;
            if (result != null && result.IsCompleted)
            {
                try
                {
                    if (LastOperationScope.Name == OpenOperationName)
                    {
                        FinishOpening();
                    }
                    else if (LastOperationScope.Name == OpenUsingOperationName)
                    {
                        FinishOpeningFromServer();
                    }
                    else if (LastOperationScope.Name == CloseOperationName)
                    {
                        FinishClosing();
                    }
                    else if (LastOperationScope.Name == SendOperationName)
                    {
                        FinishSending();
                    }
                    else
                    {
                        // A scope name with no Finish method throws, but the finally block below
                        // still disposes the scope.
                        throw new NotSupportedException(LastOperationScope.Name);
                    }
                }
                finally
                {
                    // The scope is disposed in every case, including when a Finish method throws.
                    LastOperationScope.Dispose();
                }
            }
        }
        #endregion
        #region Disposal

        /// <summary>
        /// Waits for any running operation, closes, then waits for the close to finish before the
        /// base marks the instance disposed; the base then calls Close again, which reports already
        /// closed.
        /// </summary>
        protected override void Dispose(Boolean disposing)
        {
            if (disposing)
            {
                PollExecutionUntilEnded();
                Close();
                PollExecutionUntilEnded();
            }
            base.Dispose(disposing);
        }
        #endregion

        /// <summary>
        /// Target endpoint for connect, and after an accept the peer's endpoint; Name is derived
        /// from it.
        /// </summary>
        private IPEndPoint m_settings;
        /// <summary>
        /// The connected socket used by send, clear and receive; null whenever no connection is
        /// held.
        /// </summary>
        private Socket m_socket;
        /// <summary>
        /// The listener's socket, held only between BeginAccept and its completion.
        /// </summary>
        private Socket m_serverSocket;
        /// <summary>
        /// When true, operations return after one poll and the caller must keep calling
        /// PollExecution; when false they block until finished.
        /// </summary>
        private Boolean m_supportsNonBlockingOperations;
    } // class TcpPortConnection
} // namespace Bribelio.Instrumentation
