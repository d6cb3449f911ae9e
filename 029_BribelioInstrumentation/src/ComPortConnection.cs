/*
 * Runs a binary connection over a System.IO.Ports.SerialPort, building and opening the port in
 * OnOpen from the settings held in m_settings. Each operation opens a scope with BeginOperation,
 * sets its Result and returns its Status. Send, clear and receive use the port only while the
 * connection reports itself open. OnReceiveInput leaves its scope open: PollExecution routes to
 * FetchAndProcessInput, which feeds bytes to the InputProcessor and ends the scope once the
 * processor stops. In the scoped operations an exception drops the port reference and marks the
 * connection broken.
 */
#region Using Directives

using System;
using System.Diagnostics.CodeAnalysis;
using System.IO.Ports;

using Bribelio.Core;
using Bribelio.Core.Multitasking;
using Bribelio.Core.Operations;

#endregion

namespace Bribelio.Instrumentation
{
	[SuppressMessage("Microsoft.Naming", "CA1702:CompoundWordsShouldBeCasedCorrectly", MessageId = "ComPort")]
	public class ComPortConnection : BinaryCommunicationsConnection
	{
		/// <summary>
		/// Null until OnOpen builds a port, and set back to null by close, validation failure or
		/// any caught port exception, so the code tests it before touching the port.
		/// </summary>
		private SerialPort m_serialPort;
		private ComPortSettings m_settings;
		/// <summary>
		/// Decides how OnReceiveInput waits. True polls once and returns with the operation still
		/// running, leaving later polls to drive it. False blocks in PollExecutionUntilEnded until
		/// the receive operation ends.
		/// </summary>
		private bool m_supportsNonBlockingOperations;

		public ComPortConnection()
			: this(false)
		{ }

		protected ComPortConnection(bool supportsNonBlockingOperations)
			: base(false)
		{
			m_serialPort = null;
			m_settings = new ComPortSettings();
			m_supportsNonBlockingOperations = supportsNonBlockingOperations;
		}

		public override string Name
		{
			get { return m_settings.PortName; }
		}

		public int BaudRate
		{
			get { return m_settings.BaudRate; }
		}

		public int DataBits
		{
			get { return m_settings.DataBits; }
		}

		public StopBits StopBits
		{
			get { return m_settings.StopBits; }
		}

		public Parity Parity
		{
			get { return m_settings.Parity; }
		}

		/// <summary>
		/// Port properties are read from m_settings only in OnOpen, so new settings take effect at
		/// the next open; changing them while open is refused.
		/// </summary>
		public void ChangeSettings(ComPortSettings settings)
		{
			if (settings == null)
			{ throw new ArgumentNullException("settings"); }
			if (this.IsConnectionOpen)
			{ throw new InvalidOperationException("You cannot change the connection's settings while it is open."); }

			m_settings.CopyFrom(settings);
		}

		[SuppressMessage("Microsoft.Design", "CA1031:DoNotCatchGeneralExceptionTypes")]
		[SuppressMessage("Microsoft.Usage", "CA1816:CallGCSuppressFinalizeCorrectly")]
		protected override ExecutionStatus<OperationResult> OnOpen()
		{
			var result = this.BeginOperation<OperationResult>(OpenOperationName);

			try
			{
				// A new port is built only from the closed or broken state. Any other state
				// reports success with the already-open message and leaves the current port as it
				// is.
				if (this.IsConnectionClosed || this.IsConnectionBroken)
				{
					m_serialPort = new SerialPort();

					m_serialPort.PortName = m_settings.PortName;
					m_serialPort.BaudRate = m_settings.BaudRate;
					m_serialPort.DataBits = m_settings.DataBits;
					m_serialPort.StopBits = m_settings.StopBits.ToEnumeratedValue();
					m_serialPort.Parity = m_settings.Parity.ToEnumeratedValue();

					this.ConnectionStatus.UpdateState(ConnectionState.Opening, string.Format(ResourceServices.LocalCulture, Strings.ComPortOpening, Name));

					m_serialPort.Open();

					this.ConnectionStatus.UpdateState(ConnectionState.Open, string.Format(ResourceServices.LocalCulture, Strings.ComPortIsOpen, Name));

					// The stream's finalizer is held back while this connection owns the open
					// port; OnClose re-registers it before calling Close.
					GC.SuppressFinalize(m_serialPort.BaseStream);

					result.Result = OperationResults.Succeeded;
				}
				else
				{ result.Result = OperationResults.SucceededWith(string.Format(ResourceServices.LocalCulture, Strings.ComPortAlreadyOpen, Name)); }
			}
			catch (Exception ex)
			{
				// A port that failed part-way through opening is closed if it did open, and then
				// dropped, so a retry builds a fresh SerialPort.
				if (m_serialPort != null)
				{
					if (m_serialPort.IsOpen)
					{ m_serialPort.Close(); }

					m_serialPort = null;
				}

				this.ConnectionStatus.UpdateAsBroken(ex.Message);

				result.Result = OperationResults.FailedWith(ex.Message);
			}
			finally
			{
				result.Dispose();
			}

			return result.Status;
		}

		[SuppressMessage("Microsoft.Design", "CA1031:DoNotCatchGeneralExceptionTypes")]
		protected override ExecutionStatus<OperationResult> OnClose()
		{
			var result = this.BeginOperation<OperationResult>(CloseOperationName);

			try
			{
				if (this.IsConnectionOpen)
				{
					// Undoes the SuppressFinalize from OnOpen before the stream is closed.
					if (m_serialPort.IsOpen)
					{ GC.ReRegisterForFinalize(m_serialPort.BaseStream); }

					this.ConnectionStatus.UpdateState(ConnectionState.Closing, string.Format(ResourceServices.LocalCulture, Strings.ComPortClosing, Name));

					m_serialPort.Close();
					m_serialPort = null;

					this.ConnectionStatus.UpdateState(ConnectionState.Closed, string.Format(ResourceServices.LocalCulture, Strings.ComPortClosed, Name));

					result.Result = OperationResults.Succeeded;
				}
				else
				{ result.Result = OperationResults.SucceededWith(string.Format(ResourceServices.LocalCulture, Strings.ComPortAlreadyClosed, Name)); }
			}
			catch (Exception ex)
			{
				// On a close failure the reference is dropped without a second Close attempt, and
				// the connection is recorded as broken rather than closed.
				m_serialPort = null;

				this.ConnectionStatus.UpdateAsBroken(ex.Message);

				result.Result = OperationResults.FailedWith(ex.Message);
			}
			finally
			{
				result.Dispose();
			}

			return result.Status;
		}

		public override void ValidateConnection()
		{
			// Catches a port that closed underneath the connection: the object still exists but
			// IsOpen is false. It is released and the status becomes broken, so later
			// IsConnectionOpen checks fail.
			if (m_serialPort != null && !m_serialPort.IsOpen)
			{
				m_serialPort.Close();
				m_serialPort = null;

				string message = string.Format(ResourceServices.LocalCulture, Strings.ComPortConnectionWasBroken, Name);
				this.ConnectionStatus.UpdateAsBroken(message);
			}
		}

		[SuppressMessage("Microsoft.Design", "CA1031:DoNotCatchGeneralExceptionTypes")]
		protected override ExecutionStatus<CommunicationsResult> OnSend(byte[] buffer)
		{
			var result = this.BeginOperation<CommunicationsResult>(SendOperationName);

			try
			{
				if (this.IsConnectionOpen)
				{
					// The whole buffer is handed to the port in one call; a null buffer throws
					// inside the try and is handled like a port failure.
					m_serialPort.Write(buffer, 0, buffer.Length);

					result.Result = new CommunicationsResult(CommunicationsError.None, string.Empty);
				}
				else
				{ result.Result = new CommunicationsResult(CommunicationsError.ConnectionDown, this.StatusMessage); }
			}
			catch (Exception ex)
			{
				if (m_serialPort != null)
				{
					m_serialPort.Close();
					m_serialPort = null;
				}

				this.ConnectionStatus.UpdateAsBroken(ex.Message);

				result.Result = new CommunicationsResult(CommunicationsError.ConnectionDown, ex.Message);
			}
			finally
			{
				result.Dispose();
			}

			return result.Status;
		}

		[SuppressMessage("Microsoft.Design", "CA1031:DoNotCatchGeneralExceptionTypes")]
		protected override ExecutionStatus<OperationResult> OnClearInput()
		{
			var result = this.BeginOperation<OperationResult>(ClearInputOperationName);

			try
			{
				if (this.IsConnectionOpen)
				{
					m_serialPort.DiscardInBuffer();

					result.Result = OperationResults.Succeeded;
				}
				else
				{ result.Result = OperationResults.FailedWith(this.StatusMessage); }
			}
			catch (Exception ex)
			{
				if (m_serialPort != null)
				{
					m_serialPort.Close();
					m_serialPort = null;
				}

				this.ConnectionStatus.UpdateAsBroken(ex.Message);

				result.Result = OperationResults.FailedWith(ex.Message);
			}
			finally
			{
				result.Dispose();
			}

			return result.Status;
		}

		[SuppressMessage("Microsoft.Design", "CA1031:DoNotCatchGeneralExceptionTypes")]
		protected override bool OnHasInput()
		{
			try
			{
				// An exception here counts as no input and changes no connection state, unlike the
				// other port calls.
				if (this.IsConnectionOpen && m_serialPort.BytesToRead > 0)
				{ return true; }
			}
			catch
			{ }

			return false;
		}

		[SuppressMessage("Microsoft.Design", "CA1031:DoNotCatchGeneralExceptionTypes")]
		protected override ExecutionStatus<ReceiveBinaryInputResult> OnReceiveInput()
		{
			var result = this.BeginOperation<ReceiveBinaryInputResult>(ReceiveInputOperationName);

			// The processor is started before any polling so that the first FetchAndProcessInput
			// can feed it.
			this.InputProcessor.Start();

			if (m_supportsNonBlockingOperations)
			{ this.PollExecution(); }
			else
			{ this.PollExecutionUntilEnded(); }

			return result.Status;
		}

		[SuppressMessage("Microsoft.Design", "CA1031:DoNotCatchGeneralExceptionTypes")]
		private void FetchAndProcessInput()
		{
			// Only the receive operation's scope is valid here; a missing scope or a scope for
			// another operation throws.
			var operationScope = this.LastOperationScope as ExecutionScope<ReceiveBinaryInputResult>;

			if (operationScope == null || operationScope.Name != ReceiveInputOperationName)
			{ throw new InvalidOperationException(); }

			try
			{
				this.ValidateConnection();

				if (this.IsConnectionClosed)
				{
					this.InputProcessor.Error = CommunicationsError.ConnectionDown;
					this.InputProcessor.StatusMessage = this.StatusMessage;
					this.InputProcessor.Stop();
				}
				else if (m_serialPort.BytesToRead <= 0)
				{ this.InputProcessor.Process(); }
				else
				{
					// Reads exactly the count reported at this moment. With 7 bytes waiting, a
					// 7-byte array is filled and handed to Process.
					var buffer = new byte[m_serialPort.BytesToRead];
					m_serialPort.Read(buffer, 0, buffer.Length);

					this.InputProcessor.Process(buffer);
				}
			}
			catch (Exception ex)
			{
				if (m_serialPort != null)
				{
					m_serialPort.Close();
					m_serialPort = null;
				}

				this.ConnectionStatus.UpdateAsBroken(ex.Message);
				this.InputProcessor.Error = CommunicationsError.ConnectionDown;
				this.InputProcessor.StatusMessage = ex.Message;
				this.InputProcessor.Stop();
			}

			// The scope is ended only once the processor has stopped, whether it finished, hit a
			// closed connection or caught an exception; until then, each poll keeps feeding it.
			if (this.InputProcessor.HasStopped)
			{
				operationScope.Result = this.InputProcessor.ToResult();
				operationScope.Dispose();
			}
		}

		protected void PollExecutionUntilEnded()
		{
			while (this.IsExecutingOperation)
			{
				// Sleeps 10 ms between polls, so a blocking receive checks the port about a
				// hundred times a second until the operation ends.
				System.Threading.Thread.Sleep(10);
				this.PollExecution();
			}
		}

		protected void PollExecution()
		{
			// A no-op when nothing is running, so it can be called freely. Only a running receive
			// operation leads to any work.
			if (this.IsNotExecutingOperation)
			{ return; }
			if (this.LastOperationScope == null)
			{ return; }

			if (this.LastOperationScope.Name == ReceiveInputOperationName)
			{ this.FetchAndProcessInput(); }
		}

		[SuppressMessage("Microsoft.Usage", "CA2213:DisposableFieldsShouldBeDisposed", MessageId = "m_serialPort")]
		protected override void Dispose(bool disposing)
		{
			if (disposing)
			{
				// Waits for any running operation to finish before closing, then polls again so
				// that work started by Close can end before the base disposes.
				this.PollExecutionUntilEnded();
				this.Close();
				this.PollExecutionUntilEnded();
			}

			base.Dispose(disposing);
		}
	}
}
