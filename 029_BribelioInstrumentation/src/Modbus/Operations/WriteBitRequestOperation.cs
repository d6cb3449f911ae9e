using System;
using Bribelio.Core;
using Bribelio.Core.Operations;
using Bribelio.Instrumentation.Modbus.Packets;

namespace Bribelio.Instrumentation.Modbus.Operations
{

   /// <summary>
   /// Describes a request to write to a coil bit over the MODBUS communications protocol.
   /// </summary>
   public class WriteBitRequestOperation : BaseModbusRequestOperation<ModbusRequestResult>
   {
      // Member Variables
      private ModbusDataAddress m_bitAddress;
      /// <summary>
      /// Defaults to false, so a write that is never given a value turns the coil off.
      /// </summary>
      private bool m_valueToWrite;

      #region Constructors

      /// <summary>
      /// Initializes a new instance of the WriteBitRequestOperation class.
      /// </summary>
      /// <param name="name">The name of the request operation.</param>
      public WriteBitRequestOperation(string name) : base(name)
      {
         // Defaults to the first coil; Modicon address 1 is in the Coils table, which keeps the
         // setter's rule true from the start.
         m_bitAddress = ModbusDataAddress.FromModiconAddress(1);
         m_valueToWrite = false;
      }

      #endregion

      #region Properties

      /// <summary>
      /// Gets or sets the bit in the slave device to write to in the MODBUS data table.
      /// </summary>
      /// <remarks>
      /// The MODBUS address of the bit to write to in the slave's data table must be relative to the Coil data table.
      /// </remarks>
      /// <exception cref="ArgumentException">
      /// Thrown if the given data address is not relative to the Coil data table.
      /// </exception>
      public ModbusDataAddress BitAddress
      {
         get
         {
            return m_bitAddress;
         }

         set
         {
            // Checked before the table test, so a settings change that is not allowed is reported
            // first.
            ValidateSettingsChange();
            if (value.Table != ModbusDataTableType.Coils)
            {
               string message = "The MODBUS 'Write Single Coil' request cannot write to the '" +
                  value.Table.ToString(ResourceServices.InvariantCulture) + "' table. It can only write to the '" +
                  ModbusDataTableType.Coils.ToString(ResourceServices.InvariantCulture) + "' table.";
               throw new ArgumentException(message, "value");
            }

            m_bitAddress = value;
         }
      }

      /// <summary>
      /// Gets or sets the value to write to the bit in the slave device.
      /// </summary>
      public bool ValueToWrite
      {
         get
         {
            return m_valueToWrite;
         }

         set
         {
            ValidateSettingsChange();
            m_valueToWrite = value;
         }
      }

      #endregion

      #region Base Class Overrides

      /// <summary>
      /// When implemented in a derived class, completes the MODBUS request operation.
      /// </summary>
      /// <param name="scope">The scope of data associated with the outstanding execution which is being performed.</param>
      protected override void OnExecute(ExecutionScope<ModbusRequestResult> scope)
      {
         // The base class runs first, before the controller request is started.
         base.OnExecute(scope);
         ExecutionStatusRelay<ModbusRequestResult> execution = new ExecutionStatusRelay<ModbusRequestResult>(scope);
         // The relay forwards the outcome of the controller's write to this execution scope.
         execution.Source = CommunicationsController.WriteBit(SlaveAddress, m_bitAddress, m_valueToWrite);
      }

      #endregion
   }
}
