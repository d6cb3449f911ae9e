using System;
using Bribelio.Core;
using Bribelio.Core.Operations;
using Bribelio.Instrumentation.Modbus.Packets;

namespace Bribelio.Instrumentation.Modbus.Operations
{
	/// <summary>
	/// Represents an operation that sends a generic request to a MODBUS slave device.
	/// </summary>
	public class SendModbusRequestOperation : BaseModbusRequestOperation<ModbusRequestResult>
	{
		private ModbusRequestMessagePacket m_requestPacket;

		/// <summary>
		/// Initializes an instance of the SendModbusRequestOperation class.
		/// </summary>
		///
		/// <param name="name">
		/// The name that describes the operation.
		/// </param>
		public SendModbusRequestOperation( string name ) : base( name )
		{
			m_requestPacket = null;
			return;
		}

		#region Public Properties

		/// <summary>
		/// Gets or sets the request to send to the MODBUS slave.
		/// </summary>
		///
		/// <value>
		/// An object that represents the MODBUS request to send to the MODBUS slave.
		/// </value>
		public ModbusRequestMessagePacket RequestPacket
		{
			get { return m_requestPacket; }
			set
			{
				// Settings validation runs before the null check, so the validation applies even
				// when the new value is null.
				this.ValidateSettingsChange();
				if ( value == null )
				{
					throw new ArgumentNullException( "value" );
				}
				m_requestPacket = value;
			}
		}

		#endregion

		#region Protected Methods

		/// <inheritdoc/>
		protected override void OnExecute( ExecutionScope<ModbusRequestResult> scope )
		{
			// The base operation runs first, before the packet check and before the request is
			// sent.
			base.OnExecute( scope );

			if ( m_requestPacket == null )
			{
				throw new InvalidOperationException( "Cannot execute this operation until its RequestPacket property has been assigned." );
			}

			ExecutionStatusRelay<ModbusRequestResult> relay = new ExecutionStatusRelay<ModbusRequestResult>( scope );
			// The relay passes the controller's request status through to this operation's scope.
			relay.Source = this.CommunicationsController.SendRequest( this.SlaveAddress, m_requestPacket );
		}
		#endregion
	}
}
