/*
 * Runs a Modbus Write Single Register request. The register address and value are stored until
 * execution, and each setter calls ValidateSettingsChange before storing. On execution, the base
 * setup runs first, then the slave address, register and value go to the communications
 * controller, whose returned status is bound to this operation's scope.
 */
using Bribelio.Core;
using Bribelio.Core.Operations;

namespace Bribelio.Instrumentation.Modbus.Operations
{
	// Modbus Write Single Register - 06
	// I will assume only the holding regsiter
	public class WriteRegisterRequestOperation : BaseModbusRequestOperation<ModbusRequestResult>
	{
		private ModbusDataAddress m_registerAddress;
		private short m_valueToWrite;

		public WriteRegisterRequestOperation(string name) : base(name)
		{
			// Modicon 40001 is a holding-register address, so the default already meets the table
			// rule the setter enforces.
			m_registerAddress = ModbusDataAddress.FromModiconAddress(40001);
			m_valueToWrite = 0;
		}

		public ModbusDataAddress RegisterAddress
		{
			get { return m_registerAddress; }
			set
			{
				ValidateSettingsChange();

				// Any table other than holding registers is rejected.
				if (value.Table != ModbusDataTableType.HoldingRegisters)
					throw new System.ArgumentException("The MODBUS 'Write Single Register' request cannot write to the '" + value.Table.ToString(ResourceServices.InvariantCulture) + "' table. It can only write to the '" + ModbusDataTableType.HoldingRegisters.ToString(ResourceServices.InvariantCulture) + "' table.", "value");
				m_registerAddress = value;
			}
		}

		public short ValueToWrite
		{
			get { return m_valueToWrite; }
			set
			{
				ValidateSettingsChange();
				m_valueToWrite = value;
			}
		}
		
		protected override void OnExecute(ExecutionScope<ModbusRequestResult> scope)
		{
			base.OnExecute(scope);

			// The relay takes the status returned by WriteRegister as its source.
			ExecutionStatusRelay<ModbusRequestResult> relay = new ExecutionStatusRelay<ModbusRequestResult>(scope);
			relay.Source = this.CommunicationsController.WriteRegister(this.SlaveAddress, m_registerAddress, m_valueToWrite);
		}
	} // End of the WriteRegisterRequestOperation class
} // End of the Bribelio.Instrumentation.Modbus.Operations namespace
