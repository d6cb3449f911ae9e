using System;
using System.Collections.Generic;
using System.Text;
using Bribelio.Core;
using Bribelio.Core.Operations;
using Bribelio.Instrumentation.Modbus.Packets;

namespace Bribelio.Instrumentation.Modbus
{
	/// <summary>
	/// Manages sending and receiving MODBUS packets over a communications connection.
	/// </summary>
	///
	/// <seealso cref="Bribelio.Instrumentation.Modbus.ModbusProtocols"/>
	///
	/// <seealso href="http://www.modbus.org/specs.php">Official MODBUS Specifications</seealso>
	public class ModbusSlaveController : CommunicationsController
	{
		/// <summary>
		/// The lowest value to use for the response timeout.
		/// </summary>
		public static readonly TimeSpan MinResponseTimeout = new TimeSpan( 0, 0, 0, 0, 100 );

		/// <summary>
		/// The default result timeout.
		/// </summary>
		public static readonly TimeSpan DefaultResponseTimeout = new TimeSpan( 0, 0, 1 ); // 1 second.

		#region Private Fields

		/// <summary>
		/// Set only by the constructor and ChangeConnection; it selects both how requests are
		/// encoded and how input is parsed.
		/// </summary>
		private ModbusProtocol m_protocol;
		private TimeSpan m_responseTimeout;
		private SendAndReceiveBinaryOperation m_communicationsOperation;
		/// <summary>
		/// Starts at 1 and grows by one per MODBUS/TCP request; a short wraps to negative values
		/// after 32767.
		/// </summary>
		private short m_nextTcpTransactionId;
		/// <summary>
		/// Written by OnProcessInput once processing ends and read by OnCommunicationsEnded; null
		/// means no usable response was parsed.
		/// </summary>
		private ReceiveModbusPacketResult<ModbusTransportPacket> m_receiveResult;

		#endregion

		/// <summary>
		/// Initializes an instance of the ModbusSlaveController class.
		/// </summary>
		public ModbusSlaveController() : base( false )
		{
			m_protocol = ModbusProtocol.Ascii;
			m_responseTimeout = DefaultResponseTimeout;
			m_nextTcpTransactionId = 1;
			m_receiveResult = null;

			// A single communications operation is reused for every request, so only one MODBUS
			// transaction can be outstanding at a time.
			m_communicationsOperation = new SendAndReceiveBinaryOperation( "MODBUS Transaction" );
			m_communicationsOperation.InputHandler = new ProcessBinaryInputHandler( this.OnProcessInput );
			m_communicationsOperation.Ended += this.OnCommunicationsEnded;
		}

		#region Public Properties

		/// <summary>
		/// Gets the MODBUS protocol used by this controller.
		/// </summary>
		///
		/// <value>
		/// A ModbusProtocol value indicating the protocol.
		/// </value>
		public ModbusProtocol Protocol
		{
			get { return m_protocol; }
		}

		/// <summary>
		/// Gets or sets the amount of time to wait for a MODBUS response.
		/// </summary>
		///
		/// <remarks>
		/// This value should be set reasonably to minimize operation execution time, while giving MODBUS
		/// slaves enough time to produce a response. Values below <see cref="MinResponseTimeout"/> are
		/// replaced by the minimum.
		/// </remarks>
		///
		/// <value>
		/// A TimeSpan value indicating how long to wait for a MODBUS response.
		/// </value>
		public TimeSpan ResponseTimeout
		{
			get { return m_responseTimeout; }
			set
			{
				// Values shorter than MinResponseTimeout, including zero and negative spans, are
				// raised to 100 milliseconds.
				if ( value.CompareTo( MinResponseTimeout ) < 0 )
				{
					value = MinResponseTimeout;
				}
				m_responseTimeout = value;
			}
		}

		#endregion

		/// <summary>
		/// Changes the connection and protocol used by controller to communicate with a MODBUS slave device.
		/// </summary>
		///
		/// <param name="connection">
		/// The connection to use.
		/// </param>
		///
		/// <param name="protocol">
		/// The protocol to use.
		/// </param>
		public void ChangeConnection( BinaryCommunicationsConnection connection, ModbusProtocol protocol )
		{
			// The protocol is replaced along with the connection, so later requests use the new
			// framing.
			this.Connection = connection;
			m_protocol = protocol;
		}

		#region Public Properties

		/// <summary>
		/// Gets the connection used by the controller to communicate with MODBUS slave devices.
		/// </summary>
		///
		/// <value>
		/// A <see cref="BinaryCommunicationsConnection"/> object that represents the connection used by the
		/// controller to communicate with MODBUS slave devices.
		/// </value>
		public new BinaryCommunicationsConnection Connection
		{
			get { return base.Connection as BinaryCommunicationsConnection; }

			protected set { base.Connection = value; }
		}

		#endregion

		/// <summary>
		/// Reads bits from a MODBUS slave.
		/// </summary>
		///
		/// <param name="slaveAddress">
		/// The address of the slave to read the bits from.
		/// </param>
		///
		/// <param name="startingAddress">
		/// The MODBUS data address of the first bit to read.
		/// </param>
		///
		/// <param name="bitCount">
		/// The number of bits to read.
		/// </param>
		///
		/// <returns>
		/// An object that represents the status of the operation.
		/// </returns>
		public ExecutionStatus<ModbusBitRequestResult> ReadBits( int slaveAddress, ModbusDataAddress startingAddress, int bitCount )
		{
			ExecutionScope<ModbusBitRequestResult> operation;
			ReadBitsRequestPacket request = ReadBitsRequestPacket.From( startingAddress, bitCount );

			// The function code name becomes the operation name; the scope type chosen here later
			// decides which result class OnCommunicationsEnded builds.
			operation = base.BeginOperation<ModbusBitRequestResult>( request.FunctionCode.Name );
			this.SendRequest( operation, slaveAddress, request );

			return operation.Status;
		}

		/// <summary>
		/// Reads registers from a slave device.
		/// </summary>
		///
		/// <param name="slaveAddress">
		/// The address of the slave to read the registers from.
		/// </param>
		///
		/// <param name="startingAddress">
		/// The MODBUS data address of the first register to read.
		/// </param>
		///
		/// <param name="registerCount">
		/// The number of registers to read.
		/// </param>
		///
		/// <returns>
		/// An object that represents the status of the operation.
		/// </returns>
		public ExecutionStatus<ModbusRegisterRequestResult> ReadRegisters( int slaveAddress, ModbusDataAddress startingAddress, int registerCount )
		{
			ExecutionScope<ModbusRegisterRequestResult> operation;
			ReadRegistersRequestPacket request = ReadRegistersRequestPacket.From( startingAddress, registerCount );

			operation = base.BeginOperation<ModbusRegisterRequestResult>( request.FunctionCode.Name );
			this.SendRequest( operation, slaveAddress, request );

			return operation.Status;
		}

		/// <summary>
		/// Writes a bit to a MODBUS slave.
		/// </summary>
		///
		/// <param name="slaveAddress">
		/// The address of the slave to write the bit to.
		/// </param>
		///
		/// <param name="bitAddress">
		/// The MODBUS data address of the bit to write.
		/// </param>
		///
		/// <param name="value">
		/// The new value of the bit.
		/// </param>
		///
		/// <returns>
		/// An object that represents the status of the operation.
		/// </returns>
		public ExecutionStatus<ModbusRequestResult> WriteBit( int slaveAddress, ModbusDataAddress bitAddress, bool value )
		{
			ExecutionScope<ModbusRequestResult> operation;
			WriteBitRequestPacket request = WriteBitRequestPacket.From( bitAddress, value );

			operation = base.BeginOperation<ModbusRequestResult>( request.FunctionCode.Name );
			this.SendRequest( operation, slaveAddress, request );

			return operation.Status;
		}

		/// <summary>
		/// Writes a register to a MODBUS slave.
		/// </summary>
		///
		/// <param name="slaveAddress">
		/// The address of the slave to write the register to.
		/// </param>
		///
		/// <param name="registerAddress">
		/// The MODBUS data address of the register to write.
		/// </param>
		///
		/// <param name="value">
		/// The new value of the register.
		/// </param>
		///
		/// <returns>
		/// An object that represents the status of the operation.
		/// </returns>
		public ExecutionStatus<ModbusRequestResult> WriteRegister( int slaveAddress, ModbusDataAddress registerAddress, short value )
		{
			ExecutionScope<ModbusRequestResult> operation;
			WriteRegisterRequestPacket request = WriteRegisterRequestPacket.From( registerAddress, value );

			operation = base.BeginOperation<ModbusRequestResult>( request.FunctionCode.Name );
			this.SendRequest( operation, slaveAddress, request );

			return operation.Status;
		}

		/// <summary>
		/// Sends a generic request to a MODBUS slave.
		/// </summary>
		///
		/// <param name="slaveAddress">
		/// The address of the slave to send the request to.
		/// </param>
		///
		/// <param name="request">
		/// The request to send.
		/// </param>
		///
		/// <returns>
		/// An object that represents the status of the operation.
		/// </returns>
		public ExecutionStatus<ModbusRequestResult> SendRequest( int slaveAddress, ModbusRequestMessagePacket request )
		{
			if ( request == null )
			{
				throw new ArgumentNullException( "request" );
			}

			ExecutionScope<ModbusRequestResult> operation;
			operation = base.BeginOperation<ModbusRequestResult>( request.FunctionCode.Name );
			this.SendRequest( operation, slaveAddress, request );

			return operation.Status;
		}

		#region Private Methods

		private void SendRequest( IExecutionScope operation, int slaveAddress, ModbusRequestMessagePacket request )
		{
			if ( operation == null )
			{
				throw new ArgumentNullException( "operation" );
			}

			if ( ModbusSlaveAddress.IsInvalidRequestValue( slaveAddress ) )
			{
				throw new ArgumentOutOfRangeException( "slaveAddress" );
			}

			if ( request == null )
			{
				throw new ArgumentNullException( "request" );
			}

			if ( !( request.IsRequest ) )
			{
				throw new ArgumentException( "Argument is not a 'request' packet.", "request" );
			}

			ModbusTransportPacket packet;

			// Convert the MODBUS request into a packet.
			if ( m_protocol == ModbusProtocol.Ascii )
			{
				packet = ModbusAsciiPacket.From( slaveAddress, request );
			}
			else if ( m_protocol == ModbusProtocol.Tcp )
			{
				// The transaction id is placed in the packet before it is incremented, so the
				// first TCP request carries id 1 and the next carries 2.
				packet = ModbusTcpPacket.From( m_nextTcpTransactionId, 0, slaveAddress, request );
				++m_nextTcpTransactionId;
			}
			else if ( m_protocol == ModbusProtocol.Rtu )
			{
				packet = ModbusRtuPacket.From( slaveAddress, request );
			}
			else
			{
				throw new NotSupportedException();
			}

			// Tag the operation with the packet so that we can use it in response processing later.
			base.LastOperationScope.Tag = packet;

			// Create and perform the communications operation that will send the encoded MODBUS
			// request and wait for the corresponding response.
			m_receiveResult = null;
			m_communicationsOperation.Connection = this.Connection;
			m_communicationsOperation.BytesToSend = packet.ToBinary();
			m_communicationsOperation.Execute();
		}

		private void OnProcessInput( object sender, ProcessBinaryInputEventArgs e )
		{
			if ( e == null ) { throw new ArgumentNullException( "e" ); }

			ReceiveModbusPacketResult<ModbusTransportPacket> result = null;

			// Try to interpret the received data as the appropriate MODBUS packet class.
			if ( m_protocol == ModbusProtocol.Ascii )
			{
				// An ASCII frame is parsed only once both the start byte and the end bytes have
				// arrived; until then input keeps accumulating.
				int startIndex = e.InputBuffer.IndexOf( ModbusAsciiPacket.StartByte );
				if ( startIndex >= 0 && new ImmutableByteBuffer( e.InputBuffer, startIndex ).ContainsSeries( ModbusAsciiPacket.EndBytes ) )
				{
					// Remove any 'noise' bytes.
					if ( startIndex > 0 )
					{
						e.InputBuffer.RemoveRange( 0, startIndex );
					}

					result = ModbusAsciiPacket.FromResponse( e.InputBuffer ).ToResult<ModbusTransportPacket>();
				}
			}
			else if ( m_protocol == ModbusProtocol.Rtu )
			{
				if ( e.InputBuffer.ByteCount > 0 )
				{
					// An RTU frame has no end marker, so a 20 millisecond gap after the last
					// received byte is taken as the end of the frame.
					TimeSpan ts = new TimeSpan( 0, 0, 0, 0, 20 ); // 20 milliseconds.
					if ( Ticks.Now.Subtract( e.LastReceiveTime ) > ts )
					{
						result = ModbusRtuPacket.FromResponse( e.InputBuffer ).ToResult<ModbusTransportPacket>();
						e.EndProcessing = true;
					}
				}
			}
			else if ( m_protocol == ModbusProtocol.Tcp )
			{
				// Only runs when new bytes came in on this call; an incomplete TCP packet is
				// dropped so the handler waits for more input.
				if ( e.ReceivedBytes.ByteCount > 0 )
				{
					result = ModbusTcpPacket.FromResponse( e.InputBuffer ).ToResult<ModbusTransportPacket>();
					if ( result.Error == PacketError.Incomplete )
					{
						result = null;
					}
				}
			}
			else
			{
				string message = "Protocol '{0}' not support by the ModbusSlaveController class.";
				message = String.Format( ResourceServices.InvariantCulture, message, m_protocol.Name );
				throw new NotSupportedException( message );
			}

			// Now that we have tried to interpret the response, ensure that it is for the corresponding request.
			if ( result != null )
			{
				// Get the packet we sent earlier.
				ModbusTransportPacket requestPacket;
				requestPacket = base.LastOperationScope.Tag as ModbusTransportPacket;

				// There was a problem while receiving the response.
				if ( result.Error != PacketError.None )
				{
					e.EndProcessing = true;
				}
				else
				{
					// Verify that the slave address matches.
					if ( requestPacket.SlaveAddress != result.Packet.SlaveAddress )
					{
						e.InputBuffer.RemoveRange( 0, result.Packet.ToBinary().ByteCount );
						this.OnProcessInput( this, e );
						return;
					}
					// Verify that the Transaction ID matches when using the MODBUS/TCP protocol.
					else if ( requestPacket.Protocol == ModbusProtocol.Tcp &&
						( (ModbusTcpPacket)requestPacket ).TransactionId != ( (ModbusTcpPacket)( result.Packet ) ).TransactionId )
					{
						e.InputBuffer.RemoveRange( 0, result.Packet.ToBinary().ByteCount );
						this.OnProcessInput( this, e );
						return;
					}
					else
					{
						e.EndProcessing = true;
					}
				}
			}

			// Ending without a result, as on timeout, leaves m_receiveResult null, which
			// OnCommunicationsEnded treats as a communications error.
			if ( e.EndProcessing )
			{
				// Store the result, so that it can be assigned to the operation that called us in OnCommunicationsEnded().
				m_receiveResult = result;
			}
			else
			{
				// Track how long we have waited for a response.
				if ( e.ProcessTime > m_responseTimeout )
				{
					e.Error = CommunicationsError.TimedOut;
					e.StatusMessage = Strings.CommunicationsTimeout;
					e.EndProcessing = true;
				}
			}
		}

		private void OnCommunicationsEnded( object sender, OperationResultEventArgs<ReceiveBinaryInputResult> e )
		{
			ModbusCommunicationsResult result;
			ModbusTransportPacket requestPacket;

			requestPacket = base.LastOperationScope.Tag as ModbusTransportPacket;

			// Create a MODBUS communications result object from the result of the actual communications.
			if ( m_receiveResult == null || e.Result.Error != CommunicationsError.None )
			{
				// A communications error occurred.
				result = new ModbusCommunicationsResult( requestPacket, m_receiveResult, e.Result.Error, e.Result.Message );
			}
			else
			{
				result = new ModbusCommunicationsResult( requestPacket, m_receiveResult );
			}

			// Assign the result to the operation that initiated this MODBUS request.
			if ( base.LastOperationScope is ExecutionScope<ModbusRegisterRequestResult> )
			{
				ExecutionScope<ModbusRegisterRequestResult> operation;
				operation = base.LastOperationScope as ExecutionScope<ModbusRegisterRequestResult>;
				operation.Result = new ModbusRegisterRequestResult( result );
			}
			else if ( base.LastOperationScope is ExecutionScope<ModbusBitRequestResult> )
			{
				ExecutionScope<ModbusBitRequestResult> operation;
				operation = base.LastOperationScope as ExecutionScope<ModbusBitRequestResult>;
				operation.Result = new ModbusBitRequestResult( result );
			}
			else if ( base.LastOperationScope is ExecutionScope<ModbusRequestResult> )
			{
				ExecutionScope<ModbusRequestResult> operation;
				operation = base.LastOperationScope as ExecutionScope<ModbusRequestResult>;
				operation.Result = new ModbusRequestResult( result );
			}

			( (IDisposable)base.LastOperationScope ).Dispose();
		}

		#endregion
	}

	/// <summary>
	/// The result of an operation that sends a request to read registers from a MODBUS slave, and receives a
	/// response.
	/// </summary>
	public class ModbusRegisterRequestResult : ModbusRequestResult
	{
		private ReadOnlyModbusRegisterCollection m_registers;

		/// <summary>
		/// Initializes an instance of the ModbusRegisterRequestResult class.
		/// </summary>
		public ModbusRegisterRequestResult()
		{
			return;
		}

		/// <summary>
		/// Initializes an instance of the ModbusRegisterRequestResult class.
		/// </summary>
		///
		/// <param name="communicationsResult">
		/// A <see cref="ModbusCommunicationsResult"/> object that represents the results of the packet
		/// communications between us and a MODBUS slave.
		/// </param>
		///
		/// <exception cref="ArgumentNullException">
		/// The communications result argument contains a null reference.
		/// </exception>
		[System.Diagnostics.CodeAnalysis.SuppressMessage( "Microsoft.Usage", "CA2214:DoNotCallOverridableMethodsInConstructors" )]
		public ModbusRegisterRequestResult( ModbusCommunicationsResult communicationsResult ) : base( communicationsResult )
		{
			// A failed request leaves m_registers null; the Registers property throws in that case
			// instead of returning it.
			if ( base.HasFailed )
			{
				return;
			}

			ReadRegistersRequestPacket request;
			request = communicationsResult.SentPacket.Message as ReadRegistersRequestPacket;

			ReadRegistersResponsePacket response;
			response = communicationsResult.Received.Packet.Message as ReadRegistersResponsePacket;

			if ( request == null || response == null )
			{
				throw new InvalidOperationException( "The ModbusRegisterRequestResult constructor only accepts 'Read Registers' packets." );
			}

			// The collection is based at the request's starting address, so each response register
			// is paired with the address it was read from.
			ModbusRegisterCollection registers = new ModbusRegisterCollection( request.StartingAddress );
			registers.AddRange( response.Registers );
			m_registers = new ReadOnlyModbusRegisterCollection( registers );
		}

		#region Public Properties

		/// <summary>
		/// Gets the registers read from a MODBUS slave device.
		/// </summary>
		///
		/// <value>
		/// An object that represents the read registers.
		/// </value>
		///
		/// <exception cref="InvalidOperationException">
		/// An attempt was made to read this property when the operation failed.
		/// </exception>
		public ReadOnlyModbusRegisterCollection Registers
		{
			get
			{
				if ( base.HasFailed )
				{
					throw new InvalidOperationException( "You cannot read the Registers property if the request operation failed." );
				}
				return m_registers;
			}
		}

		#endregion
	}
}
