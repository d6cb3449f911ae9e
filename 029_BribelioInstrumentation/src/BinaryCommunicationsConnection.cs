using System;
using System.Diagnostics.CodeAnalysis;
using Bribelio.Core;
using Bribelio.Core.Operations;

namespace Bribelio.Instrumentation
{
    /// <summary>
    /// Represents a communications connection that supports
    /// send and receive operations of type <see cref="Byte"/> arrays.
    /// </summary>
    /// <seealso cref="CommunicationsConnection"/>
    public abstract class BinaryCommunicationsConnection : CommunicationsConnection
    {
        #region Constants

        /// <summary>
        /// Gets the name of the connection's open operation.
        /// </summary>
        protected const String OpenOperationName = "Open";

        /// <summary>
        /// Gets the name of the connection's close operation.
        /// </summary>
        protected const String CloseOperationName = "Close";

        /// <summary>
        /// Gets the name of the connection's send operation.
        /// </summary>
        protected const String SendOperationName = "Send";

        /// <summary>
        /// Gets the name of the connection's clear-input operation.
        /// </summary>
        protected const String ClearInputOperationName = "Clear Input";

        /// <summary>
        /// Gets the name of the connection's receive-input operation.
        /// </summary>
        protected const String ReceiveInputOperationName = "Receive Input";
        #endregion

        /// <summary>
        /// Initializes a new instance of this class.
        /// </summary>
        /// <param name="supportsConcurrentOperations">
        /// Does the concrete connection supports sending and
        /// receiving I/O at the same time?
        /// </param>
        protected BinaryCommunicationsConnection(Boolean supportsConcurrentOperations)
            : base(supportsConcurrentOperations)
        {
            // Every binary connection owns exactly one processor, so only one receive can run at a
            // time; ReceiveInputUsing enforces this through IsRunning.
            m_inputProcessor = new BinaryInputProcessor();
        }

        /// <summary>
        /// Sends the specified byte array.
        /// </summary>
        /// <param name="buffer">The
        /// <see cref="Byte"/> [] to send.</param>
        /// <returns>The operation's
        /// <see cref="ExecutionStatus{CommunicationsResult}"/>
        /// </returns>
        /// <exception cref="ArgumentNullException">
        /// <paramref name="buffer"/> is <see langword="null"/>.
        /// </exception>
        /// <exception cref="ObjectDisposedException">
        /// This instance has been disposed.
        /// </exception>
        /// <exception cref="InvalidOperationException">
        /// The connection is closed.
        /// </exception>
        public ExecutionStatus<CommunicationsResult> Send(Byte[] buffer)
        {
            // Disposal is checked before the argument, so a disposed connection reports
            // ObjectDisposedException even for a bad buffer.
            if (WasDisposed) throw new ObjectDisposedException(GetType().FullName);
            // An empty array is rejected too, although the exception type names only null; callers
            // must send at least one byte.
            if (buffer == null || buffer.Length <= 0) throw new ArgumentNullException("buffer");
            // Validation runs before OnSend, so a dropped socket is marked broken and OnSend then
            // answers ConnectionDown without touching it.
            ValidateConnection();
            return( OnSend(buffer) );
        }

        /// <summary>
        /// Clears the connection's input.
        /// </summary>
        /// <returns>The operation's
        /// <see cref="ExecutionStatus{OperationResult}"/>
        /// </returns>
        /// <exception cref="ObjectDisposedException">
        /// This instance has been disposed.
        /// </exception>
        /// <exception cref="InvalidOperationException">
        /// The connection is closed.
        /// </exception>
        public ExecutionStatus<OperationResult> ClearInput()
        {
            if (WasDisposed) throw new ObjectDisposedException(GetType().FullName);
            // Validating here lets OnClearInput see the broken state and report failure instead of
            // reading a closed socket.
            ValidateConnection();
            return( OnClearInput() );
        }

        /// <summary>
        /// Gets a flag that indicates if the connection has input
        /// to process.
        /// </summary>
        /// <value><para>This is <see langword="true"/> if the remote host
        /// has sent a <see cref="Byte"/>[] to the connection which the
        /// connection can now process; otherwise, this is
        /// <see langword="false"/>.</para>
        /// <para>If this is <see langword="false"/>, any calls to
        /// <see cref="ReceiveInput"/> or
        /// <see cref="ReceiveInputUsing"/> probably won't return
        /// meaningful results since the connection has nothing
        /// to process.</para></value>
        /// <exception cref="ObjectDisposedException">
        /// This instance has been disposed.
        /// </exception>
        /// <exception cref="InvalidOperationException">
        /// The connection is closed.
        /// </exception>
        public Boolean HasInput {
            get {
                // Reading this property can change the connection state, because
                // ValidateConnection may mark the link broken.
                if (WasDisposed) throw new ObjectDisposedException(GetType().FullName);
                ValidateConnection();
                return OnHasInput();
            }
        }

        /// <summary>Receives binary input using
        /// <see cref="OnProcessBinaryInputOnce"/>.</summary>
        /// <returns>The operation's
        /// <see cref="ExecutionStatus{ReceiveBinaryInputResult}"/>
        /// </returns>
        /// <exception cref="ObjectDisposedException">
        /// This instance has been disposed.
        /// </exception>
        /// <exception cref="InvalidOperationException">
        /// The connection is already busy processing an
        /// operation, or it is closed, or the connection
        /// is broken.
        /// </exception>
        public ExecutionStatus<ReceiveBinaryInputResult> ReceiveInput()
        {
            // The default handler ends processing after the first chunk, so the receive returns as
            // soon as any input has been processed.
            return
                ReceiveInputUsing(OnProcessBinaryInputOnce);
        }

        /// <summary>Receives binary input using the specified
        /// input handler.</summary>
        /// <remarks>
        /// <para>
        /// Specify <see cref="OnProcessBinaryInputOnce"/> to
        /// receive a single chunk of input and immediately return
        /// the results; or specify a different input handler
        /// to loop until you've received a specific amount of
        /// input, e.g. the bytes needed to create a valid protocol
        /// data unit.</para>
        /// <para>The status's <see cref="ExecutionStatus{O}.Progress"/>
        /// indicates the percentage complete that the connection is,
        /// with respect to processing input.</para>
        /// </remarks>
        /// <param name="inputHandler">The handler to use when the
        /// connection receives input from the remote host.</param>
        /// <returns>The operation's
        /// <see cref="ExecutionStatus{ReceiveBinaryInputResult}"/>
        /// </returns>
        /// <exception cref="ArgumentNullException">
        /// <paramref name="inputHandler"/>
        /// is <see langword="null"/>.
        /// </exception>
        /// <exception cref="ObjectDisposedException">
        /// This instance has been disposed.
        /// </exception>
        /// <exception cref="InvalidOperationException">
        /// The connection is already busy processing an
        /// operation, or it is closed, or the connection
        /// is broken.
        /// </exception>
        public ExecutionStatus<ReceiveBinaryInputResult> ReceiveInputUsing(ProcessBinaryInputHandler inputHandler)
        {
            if (WasDisposed) throw new ObjectDisposedException(GetType().FullName);
            // The busy check comes before the null check, so a running receive is reported even
            // when the handler argument is also null.
            if (m_inputProcessor.IsRunning) throw new InvalidOperationException("The connection is already busy receiving input.");
            if (inputHandler == null) throw new ArgumentNullException("inputHandler");
            ValidateConnection();
            // The handler is swapped in only after the busy check, so a running receive never has
            // its handler replaced mid-stream.
            m_inputProcessor.InputHandler = inputHandler;
            return( OnReceiveInput() );
        }

        /// <summary>
        /// Setting EndProcessing on the first call makes a single pass; custom handlers leave it
        /// false to keep gathering bytes until a whole unit arrives.
        /// </summary>
        private void OnProcessBinaryInputOnce(Object sender, ProcessBinaryInputEventArgs e)
        {
            e.EndProcessing = true;
        }

        /// <summary>
        /// Gets the input processor.
        /// </summary>
        /// <returns>
        /// The connection's <see cref="BinaryInputProcessor"/>
        /// queue.
        /// </returns>
        protected BinaryInputProcessor InputProcessor { get { return m_inputProcessor; } }
        /// <summary>
        /// Set once in the constructor and never replaced.
        /// </summary>
        private BinaryInputProcessor m_inputProcessor;

        /// <summary>
        /// Sends the specified byte array.
        /// </summary>
        /// <param name="buffer">The
        /// <see cref="Byte"/> [] to send.</param>
        /// <returns>The operation's
        /// <see cref="ExecutionStatus{CommunicationsResult}"/>
        /// </returns>
        protected abstract ExecutionStatus<CommunicationsResult> OnSend(Byte[] buffer);

        /// <summary>
        /// Clears the connection's input.
        /// </summary>
        /// <returns>The operation's
        /// <see cref="ExecutionStatus{OperationResult}"/>
        /// </returns>
        protected abstract ExecutionStatus<OperationResult> OnClearInput();


        /// <summary>
        /// Determines if there is any input to process from
        /// the remote host.
        /// </summary>
        /// <remarks>
        /// <para>Returns <see langword="true"/> if the remote
        /// host has sent a <see cref="Byte"/>[] to the connection
        /// which the connection can now process; otherwise,
        /// returns <see langword="false"/>.</para>
        /// <para>If it returns <see langword="false"/>, any calls to <see cref="OnReceiveInput"/>
        /// probably won't return meaningful results since the connection
        /// has nothing to process.</para></remarks>
        /// <returns><see langword="true"/> if the remote
        /// host has sent something; otherwise,
        /// <see langword="false"/>.</returns>
        protected abstract Boolean OnHasInput();

        /// <summary>
        /// Receives input from the remote host and processes it
        /// as needed.
        /// </summary>
        /// <remarks>
        /// <para>The operation's
        /// <see cref="ExecutionStatus{ReceiveBinaryInputResult}.Progress"/>
        /// indicates the percentage complete that the connection is,
        /// with respect to processing input.</para>
        /// </remarks>
        /// <returns>The operation's
        /// <see cref="ExecutionStatus{ReceiveBinaryInputResult}"/>
        /// </returns>
        protected abstract ExecutionStatus<ReceiveBinaryInputResult> OnReceiveInput();
    } // class BinaryCommunicationsConnection
} // namespace Bribelio.Instrumentation
