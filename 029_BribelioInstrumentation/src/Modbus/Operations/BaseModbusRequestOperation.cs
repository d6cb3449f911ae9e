using System;
using Bribelio.Core.Operations;

namespace Bribelio.Instrumentation.Modbus.Operations
{
	/// <summary>
	/// Base class for operations that send one request to a MODBUS slave through a
	/// <see cref="ModbusSlaveController"/>.
	/// </summary>
	public abstract class BaseModbusRequestOperation<TResult> : Operation<TResult> where TResult : OperationResult, new()
	{
		private ModbusSlaveController m_communicationsController;
		private int m_slaveAddress;
		private TimeSpan m_responseTimeout;

		/// <summary>
		/// Initializes an instance for slave address 1 and the controller's default response timeout.
		/// </summary>
		///
		/// <param name="name">
		/// The name that describes the operation.
		/// </param>
		protected BaseModbusRequestOperation( string name ) : base( name )
		{
			m_communicationsController = null;
			m_slaveAddress = 1;
			m_responseTimeout = ModbusSlaveController.DefaultResponseTimeout;
		}

		#region Public Properties

		/// <summary>
		/// Gets or sets the controller that sends the request.
		/// </summary>
		public ModbusSlaveController CommunicationsController
		{
			get { return m_communicationsController; }
			set
			{
				this.ValidateSettingsChange();
				m_communicationsController = value;
			}
		}

		/// <summary>
		/// Gets or sets the address of the slave that receives the request (0 broadcasts).
		/// </summary>
		///
		/// <exception cref="ArgumentOutOfRangeException">
		/// The value is not a valid request address.
		/// </exception>
		public int SlaveAddress
		{
			get { return m_slaveAddress; }
			set
			{
				this.ValidateSettingsChange();
				if ( ModbusSlaveAddress.IsInvalidRequestValue( value ) )
				{
					throw new ArgumentOutOfRangeException( "value" );
				}
				m_slaveAddress = value;
			}
		}

		/// <summary>
		/// Gets or sets how long the slave has to respond; it is given to the controller when the
		/// operation executes.
		/// </summary>
		///
		/// <exception cref="ArgumentOutOfRangeException">
		/// The value is shorter than <see cref="ModbusSlaveController.MinResponseTimeout"/>.
		/// </exception>
		public TimeSpan ResponseTimeout
		{
			get { return m_responseTimeout; }
			set
			{
				this.ValidateSettingsChange();
				if ( value.CompareTo( ModbusSlaveController.MinResponseTimeout ) < 0 )
				{
					throw new ArgumentOutOfRangeException( "value" );
				}
				m_responseTimeout = value;
			}
		}

		#endregion

		#region Protected Methods

		/// <summary>
		/// Checks that a controller is assigned and gives it the response timeout; derived classes
		/// call this first, then send their request.
		/// </summary>
		protected override void OnExecute( ExecutionScope<TResult> scope )
		{
			if ( m_communicationsController == null )
			{
				throw new InvalidOperationException( "Cannot execute this operation until its CommunicationsController property has been assigned." );
			}

			m_communicationsController.ResponseTimeout = m_responseTimeout;
		}

		/// <summary>
		/// Throws if the operation is executing, since settings are read while it runs.
		/// </summary>
		protected void ValidateSettingsChange()
		{
			if ( this.IsExecuting )
			{
				throw new InvalidOperationException( "Cannot change a MODBUS request operation's settings while it is executing." );
			}
		}

		#endregion
	}
}
