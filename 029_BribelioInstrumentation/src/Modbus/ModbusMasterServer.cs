using System;
using System.Diagnostics.CodeAnalysis;
using Bribelio.Core;
using Bribelio.Core.Operations;
using Bribelio.Instrumentation.Modbus.Packets;
using Bribelio.Instrumentation;

namespace Bribelio.Instrumentation.Modbus
{
	/// <summary>
	/// Listens for one Modbus request at a time and answers it in the protocol of that request. The
	/// handlers below complete the scope each call opens.
	/// </summary>
	public class ModbusMasterServer : CommunicationsController
	{
		#region Fields and Constants

		public const string ListenOperationName = "Listen";
		public const string SendResponseOperationName = "Send Response";

		private ModbusProtocol m_protocol;
		private TimeSpan m_timeout;
		private bool m_wasAbortRequested;
		private SendBinaryOperation m_sendOperation;
		private ReceiveBinaryInputOperation m_receiveInputOperation;
		private ReceiveModbusPacketResult<ModbusTransportPacket> m_receiveResult;
		private ModbusTransportPacket m_pendingRequest;
		private bool m_hasReceivedRequest;
		private Ticks m_lastReceivedRequestTimeInTicks;
		
		#endregion
		
		#region Construction and Destruction

		public ModbusMasterServer()
			: base(false)
		{
			m_protocol = ModbusProtocol.Ascii;
			// MaxValue means no timeout; OnProcessInput skips the timeout check for it.
			m_timeout = TimeSpan.MaxValue;
			m_wasAbortRequested = false;
			m_receiveResult = null;
			m_pendingRequest = null;
			m_hasReceivedRequest = false;

			m_receiveInputOperation = new ReceiveBinaryInputOperation("Receive Input");
			m_receiveInputOperation.InputHandler = this.OnProcessInput;
			m_receiveInputOperation.Ended += this.OnReceiveInputEnded;
			
			m_sendOperation = new SendBinaryOperation(ModbusMasterServer.SendResponseOperationName);
			m_sendOperation.Ended += this.OnSendEnded;
		}

		#endregion
		
		#region Methods

		public ModbusProtocol Protocol
		{
			get { return m_protocol; }
		}

		/// <summary>
		/// The protocol decides how OnProcessInput frames incoming bytes, so it must match the
		/// connection.
		/// </summary>
		public void ChangeConnection(BinaryCommunicationsConnection connection, ModbusProtocol protocol)
		{
			this.Connection = connection;
			m_protocol = protocol;
		}

		public new BinaryCommunicationsConnection Connection
		{
			get { return base.Connection as BinaryCommunicationsConnection; }
			protected set { base.Connection = value; }
		}

		public void RequestAbort()
		{
			// Only sets a flag, which is checked on the next input-processing pass, so the listen
			// ends then and not at once.
			m_wasAbortRequested = true;
		}

		public bool WasAbortRequested
		{
			get { return m_wasAbortRequested; }
		}

		public ExecutionStatus<ModbusCommunicationsResult> Listen()
		{
			return this.ListenUntil(TimeSpan.MaxValue);
		}

		/// <summary>
		/// Clears any pending request, so a request not yet answered can no longer be answered once
		/// listening starts again.
		/// </summary>
		public ExecutionStatus<ModbusCommunicationsResult> ListenUntil(TimeSpan value)
		{
			if (this.Connection == null)
				throw new InvalidOperationException("Connection has not been assigned yet.");
			if (!ModbusProtocol.StandardTypes.Contains(m_protocol))
				throw new NotSupportedException();

			// Reset variables
			m_pendingRequest = null;

			// Set up the scope
			ExecutionScope<ModbusCommunicationsResult> scope = this.BeginOperation<ModbusCommunicationsResult>(ListenOperationName);

			// Set up the listen operation with options
			m_wasAbortRequested = false;
			m_timeout = value;
			m_receiveResult = null;
			m_receiveInputOperation.Connection = this.Connection;
			
			// Start listening
			m_receiveInputOperation.Execute();

			return scope.Status;
		}

		[SuppressMessage("Microsoft.Design", "CA1011:ConsiderPassingBaseTypesAsParameters")]
		public ExecutionStatus<CommunicationsResult> SendResponse(ModbusResponseMessagePacket response)
		{
			if (response == null)
				throw new ArgumentNullException("response");
			if (this.Connection == null)
				throw new InvalidOperationException("Connection has not been assigned yet.");
			if (m_pendingRequest == null)
				throw new InvalidOperationException("You cannot send a response until you have a pending request.");
			
			ModbusTransportPacket packet;
			// The response reuses the request's protocol and slave address. TCP also echoes the
			// transaction and protocol ids.
			if (m_pendingRequest.Protocol == ModbusProtocol.Ascii)
			{
				packet = ModbusAsciiPacket.From(m_pendingRequest.SlaveAddress, response);
			}
			else if (m_pendingRequest.Protocol == ModbusProtocol.Rtu)
			{
				packet = ModbusRtuPacket.From(m_pendingRequest.SlaveAddress, response);
			}
			else if (m_pendingRequest.Protocol == ModbusProtocol.Tcp)
			{
				ModbusTcpPacket tcpPacket = m_pendingRequest as ModbusTcpPacket;
				packet = ModbusTcpPacket.From(tcpPacket.TransactionId, tcpPacket.ProtocolId, tcpPacket.SlaveAddress, response);
			}
			else
			{
				throw new NotSupportedException();
			}

			// Set up the scope
			ExecutionScope<CommunicationsResult> scope = this.BeginOperation<CommunicationsResult>(ModbusMasterServer.SendResponseOperationName);

			// Set up the send operation with options
			m_sendOperation.Connection = this.Connection;
			m_sendOperation.BytesToSend = packet.ToBinary();

			// Send the response
			m_sendOperation.Execute();

			return scope.Status;
		}

		public ModbusTransportPacket PendingRequest
		{
			get { return m_pendingRequest; }
		}

		public bool HasReceivedRequest
		{
			get { return m_hasReceivedRequest; }
		}

		public DateTime LastReceivedRequestTime
		{
			get
			{
				if (!m_hasReceivedRequest)
					throw new InvalidOperationException("You cannot access this property if a request has never been received.");
				return m_lastReceivedRequestTimeInTicks.ToDateTime();
			}
		}

		public Ticks LastReceivedRequestTimeInTicks
		{
			get
			{
				if (!m_hasReceivedRequest)
					throw new InvalidOperationException("You cannot access this property if a request has never been received.");
				return m_lastReceivedRequestTimeInTicks;
			}
		}
		
		#endregion
		
		#region Event Handlers
		/// <summary>
		/// Called repeatedly while bytes arrive. It sets EndProcessing on a valid packet, an abort
		/// or a timeout.
		/// </summary>
		private void OnProcessInput(object sender, ProcessBinaryInputEventArgs e)
		{
			if (e == null)
				throw new ArgumentNullException("e");
			ReceiveModbusPacketResult<ModbusTransportPacket> result = null;
			
			if (m_protocol == ModbusProtocol.Ascii)
			{
				// Find the first start byte
				int startIndex = e.InputBuffer.IndexOf(ModbusAsciiPacket.StartByte);
				// Bytes before ':' cannot belong to a frame. With no ':' at all, the whole buffer
				// is dropped.
				if (startIndex >= 0)
				{
					if (startIndex > 0)
						e.InputBuffer.RemoveRange(0, startIndex); // Remove everything until the start byte
					
					// Attempt to parse the response and update the input operation status message
					if (e.InputBuffer.ContainsSeries(ModbusAsciiPacket.EndBytes))
						result = ModbusAsciiPacket.FromRequest(e.InputBuffer).ToResult<ModbusTransportPacket>();
				}
				else
				{
					e.InputBuffer.Clear();
				}
			}
			else if (m_protocol == ModbusProtocol.Rtu)
			{
				// RTU doesn't have a special character which indicates the end of the packet.  Instead
				// packets are separated by a quiet time.  After a certain amount of time passes with no new 
				// data I try to parse the packet.  If the packet is not complete I dump the packet and continue
				// This assumes the first byte starts a packet, which might not be what you are looking for.
				if (e.InputBuffer.ByteCount > 0)
				{
					// If the 16-bit CRC fails (BAD) then we want to quit and throw the data away.
					TimeSpan quietTime = new TimeSpan(0, 0, 0, 0, 20); // Suppose to wait 1.5 character times, or 2.5 character times if using a baudrate higher than 19200.  We are using 9600 which has a character time of 10ms so we will wait 20ms
					// A frame is parsed only after this much silence, because RTU has no end
					// marker.
					if (Ticks.Now.Subtract(e.LastReceiveTime) > quietTime)
					{
						result = ModbusRtuPacket.FromRequest(e.InputBuffer).ToResult<ModbusTransportPacket>();
						// RTU frames have no start marker, so any failure, including Incomplete,
						// drops the buffer to resynchronize.
						if (result.Error != PacketError.None)
							e.InputBuffer.Clear();
					}
				}
			}
			else if (m_protocol == ModbusProtocol.Tcp)
			{
				// TCP doesn't have a special character which indicates the start of the packet.  Instead packets are
				// contained in their own TCP data frames
				if (e.ReceivedBytes.ByteCount > 0)
					result = ModbusTcpPacket.FromRequest(e.InputBuffer).ToResult<ModbusTransportPacket>();
			}
			else
			{
				string message = "Protocol '{0}' not support by the ModbusMasterServer class.";
				message = string.Format(ResourceServices.InvariantCulture, message, m_protocol.Name);
				throw new NotSupportedException(message);
			}

			// Remember any valid packet
			if (result != null)
			{
				// A valid packet ends processing right away and skips the abort and timeout
				// checks.
				if (result.Error == PacketError.None)
				{
					e.EndProcessing = true;
					m_receiveResult = result;
					return;
				}
				else if (result.Error != PacketError.Incomplete)
				{
					// Incomplete data is kept so later bytes can finish the frame. Any other
					// failure discards it.
					e.InputBuffer.Clear();
				}
			}

			// Failsafe check for aborts or timeouts
			if (m_wasAbortRequested)
			{
				e.EndProcessing = true;
			}
			else if (m_timeout != TimeSpan.MaxValue)
			{
				if (e.ProcessTime > m_timeout)
				{
					e.Error = CommunicationsError.TimedOut;
					e.StatusMessage = Strings.CommunicationsTimeout;
					e.EndProcessing = true;
				}
			}
		} // End of the OnProcessInput method

		private void OnReceiveInputEnded(object sender, OperationResultEventArgs<ReceiveBinaryInputResult> e)
		{
			ModbusCommunicationsResult result;
			// A receive error or the lack of a parsed packet both count as failure, carrying the
			// connection's error and message.
			if (m_receiveResult == null || e.Result.Error != CommunicationsError.None)
				result = new ModbusCommunicationsResult(null, m_receiveResult, e.Result.Error, e.Result.Message);
			else
				result = new ModbusCommunicationsResult(null, m_receiveResult);

			if (result.HasSucceeded && result.Received != null && result.Received.HasSucceeded && result.Received.Packet != null)
			{
				// A request becomes pending only on full success, which is what allows
				// SendResponse.
				m_pendingRequest = result.Received.Packet;
				m_hasReceivedRequest = true;
				m_lastReceivedRequestTimeInTicks = Ticks.Now;
			}

			ExecutionScope<ModbusCommunicationsResult> scope = this.LastOperationScope as ExecutionScope<ModbusCommunicationsResult>;
			if (scope != null)
				scope.Result = result;
			// Disposing completes the Listen scope opened by ListenUntil.
			this.LastOperationScope.Dispose();
		} // End of the OnReciveInputEnded method

		private void OnSendEnded(object sender, OperationResultEventArgs<CommunicationsResult> e)
		{
			// On a failed send the request stays pending, so the response can be sent again.
			if (e.Result.HasSucceeded)
				m_pendingRequest = null;
			
			ExecutionScope<CommunicationsResult> scope = this.LastOperationScope as ExecutionScope<CommunicationsResult>;
			scope.Result = e.Result;
			scope.Dispose();
		} // End of the OnSendEnded method
		
		#endregion
	} // End of the ModbusMasterServer class
} // End of the Bribelio.Instrumentation.Modbus namespace
