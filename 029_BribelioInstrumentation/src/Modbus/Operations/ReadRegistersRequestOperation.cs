/*
 * Describes a Modbus request for a run of holding or input registers from one slave. Each setter
 * first calls ValidateSettingsChange, then enforces table or range. Execution delegates the read
 * to the CommunicationsController's ReadRegisters with the current slave address, starting address
 * and count.
 */
using System;
using Bribelio.Core.Operations;

namespace Bribelio.Instrumentation.Modbus.Operations
{
  public class ReadRegistersRequestOperation : BaseModbusRequestOperation<ModbusRegisterRequestResult>
  {
    #region Constructors

    public ReadRegistersRequestOperation(string name)
      : base(name)
    {
      // Modicon 40001 is the first holding register, so the default reads a single holding
      // register.
      m_startingAddress = ModbusDataAddress.FromModiconAddress(40001);
      m_registerCount = 1;
    }

    #endregion Constructors

    #region Public Properties

    public ModbusDataAddress StartingAddress
    {
      get { return m_startingAddress; }

      set
      {
        ValidateSettingsChange();

        // A coil or discrete-input address throws ArgumentException and leaves the previous
        // address in place.
        if (value.Table != ModbusDataTableType.HoldingRegisters && value.Table != ModbusDataTableType.InputRegisters)
        {
          string message = "The StartingAddress property cannot cannot reference the '" + value.Table.ToString(ResourceServices.InvariantCulture) + "' table. It must reference a Holding Register or Input Register.";
          throw new ArgumentException(message, "value");
        }

        m_startingAddress = value;
      }
    }

    public int RegisterCount
    {
      get { return m_registerCount; }

      set
      {
        ValidateSettingsChange();
        // Valid counts run from 1 to 125 registers; values outside that throw and keep the old
        // count.
        if (value < 1 || value > MaxRegisters) throw new ArgumentOutOfRangeException("value");
        m_registerCount = value;
      }
    }

    #endregion Public Properties

    #region Public Constants

    public const int MaxRegisters = 125;

    #endregion Public Constants

    #region BaseModbusRequestOperation<ModbusRegisterRequestResult> Members

    protected override void OnExecute(ExecutionScope<ModbusRegisterRequestResult> scope)
    {
      // The base OnExecute runs first, before the relay is created and bound to the controller's
      // read.
      base.OnExecute(scope);

      var relay = new ExecutionStatusRelay<ModbusRegisterRequestResult>(scope);
      relay.Source = CommunicationsController.ReadRegisters(SlaveAddress, m_startingAddress, m_registerCount);
    }

    #endregion BaseModbusRequestOperation<ModbusRegisterRequestResult> Members

    #region Private Fields

    private ModbusDataAddress m_startingAddress;
    private int m_registerCount;

    #endregion Private Fields
  }
}
