/*
 * Describes a Modbus request for a run of coils or discrete inputs from one slave. Both settings
 * pass ValidateSettingsChange before changing and are then checked by table or range. Executing
 * hands the read to the CommunicationsController's ReadBits, whose outcome is relayed into this
 * operation's scope.
 */
using System;
using Bribelio.Core.Operations;

namespace Bribelio.Instrumentation.Modbus.Operations
{
  public class ReadBitsRequestOperation : BaseModbusRequestOperation<ModbusBitRequestResult>
  {
    #region Constructors

    public ReadBitsRequestOperation(string name)
      : base(name)
    {
      // Modicon address 1 is the first coil, so a new operation reads one coil until changed.
      m_startingAddress = ModbusDataAddress.FromModiconAddress(1);
      m_bitCount = 1;
    }

    #endregion Constructors

    #region Public Properties

    public ModbusDataAddress StartingAddress
    {
      get { return m_startingAddress; }

      set
      {
        ValidateSettingsChange();

        if (value.Table != ModbusDataTableType.Coils && value.Table != ModbusDataTableType.DiscreteInputs)
        {
          string message = "The StartingAddress property cannot cannot reference the '" + value.Table.ToString(ResourceServices.InvariantCulture) + "' table. It must reference a Coil or Discrete Input.";
          throw new ArgumentException(message, "value");
        }

        m_startingAddress = value;
      }
    }

    public int BitCount
    {
      get { return m_bitCount; }

      set
      {
        ValidateSettingsChange();
        // The allowed range is 1 to 2000 bits; 0 or 2001 throws and keeps the old count.
        if (value < 1 || value > MaxBits) throw new ArgumentOutOfRangeException("value");
        m_bitCount = value;
      }
    }

    #endregion Public Properties

    #region Public Constants

    public const int MaxBits = 2000;

    #endregion Public Constants

    protected override void OnExecute(ExecutionScope<ModbusBitRequestResult> scope)
    {
      base.OnExecute(scope);

      // No result is set directly here; the relay is given the controller's ReadBits operation as
      // its Source.
      var relay = new ExecutionStatusRelay<ModbusBitRequestResult>(scope);
      relay.Source = CommunicationsController.ReadBits(SlaveAddress, m_startingAddress, m_bitCount);
    }

    #region Private Fields

    ModbusDataAddress m_startingAddress;
    int m_bitCount;

    #endregion Private Fields
  }
}
