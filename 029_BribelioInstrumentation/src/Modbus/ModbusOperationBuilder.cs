using System;
using Bribelio.Core.Collections;
using Bribelio.Core.Operations;
using Bribelio.Instrumentation.Modbus.Operations;
using Bribelio.Instrumentation.Modbus.Packets;

namespace Bribelio.Instrumentation.Modbus
{

   /// <summary>
   /// Describes a class which can build MODBUS operations on behalf of an object.
   /// </summary>
   public class ModbusOperationBuilder
   {
      // Member Variables
      private ModbusSlaveController m_slaveController;
      /// <summary>
      /// Defaults to slave address 1; no range check is made here, so any int is passed through to
      /// every operation built.
      /// </summary>
      private int m_slaveAddress;
      private TimeSpan m_responseTimeout;
      private string m_operationName;

      /// <summary>
      /// Initializes a new instance of the ModbusOperationBuilder class.
      /// </summary>
      public ModbusOperationBuilder()
      {
         // A null controller is allowed at build time; the built operations receive it as is and
         // only use it when they execute.
         m_slaveController = null;
         m_slaveAddress = 1;
         // Starts at the controller's default so that operations built without touching this
         // property behave like direct controller requests.
         m_responseTimeout = ModbusSlaveController.DefaultResponseTimeout;
         m_operationName = string.Empty;
      }

      #region Properties

      /// <summary>
      /// Gets or sets the slave controller which will perform the operations.
      /// </summary>
      public ModbusSlaveController CommunicationsController
      {
         get
         {
            return m_slaveController;
         }

         set
         {
            m_slaveController = value;
         }
      }

      /// <summary>
      /// Gets or sets the MODBUS-defined address of the slave device which will receive the request.
      /// </summary>
      public int SlaveAddress
      {
         get
         {
            return m_slaveAddress;
         }

         set
         {
            m_slaveAddress = value;
         }
      }

      /// <summary>
      /// Gets or sets the amount of time the slave device has to respond to a request before the request times out.
      /// </summary>
      public TimeSpan ResponseTimeout
      {
         get
         {
            return m_responseTimeout;
         }

         set
         {
            // Rejects any timeout shorter than the controller minimum; equal to the minimum is
            // accepted, since CompareTo then returns 0.
            if (value.CompareTo(ModbusSlaveController.MinResponseTimeout) < 0)
            {
               throw new ArgumentOutOfRangeException("value");
            }

            m_responseTimeout = value;
         }
      }

      /// <summary>
      /// Gets or sets the name of the MODBUS operation.
      /// </summary>
      public string OperationName
      {
         get
         {
            return m_operationName;
         }

         set
         {
            // Null is stored as an empty string so that built operations never receive a null
            // name.
            if (value == null)
            {
               value = string.Empty;
            }

            m_operationName = value;
         }
      }

      #endregion

      #region Functions

      /// <summary>
      /// Builds a 'Read Bits' request operation using the current builder settings.
      /// </summary>
      /// <param name="startingAddress">
      /// The MODBUS address of the first bit to read from in the slave's data table.
      /// </param>
      /// <param name="bitCount">
      /// The number of bits to read.  This value must be between 1 and 2000.
      /// </param>
      /// <returns>The request operation object.</returns>
      public ReadBitsRequestOperation BuildReadBitsRequest(ModbusDataAddress startingAddress, int bitCount)
      {
         // Every Build method copies the builder's current settings into a new operation, so
         // changing the builder afterwards does not affect operations already built.
         ReadBitsRequestOperation operation = new ReadBitsRequestOperation(m_operationName);
         operation.CommunicationsController = m_slaveController;
         operation.SlaveAddress = m_slaveAddress;
         operation.ResponseTimeout = m_responseTimeout;

         operation.StartingAddress = startingAddress;
         // The 1 to 2000 range is not checked here; any enforcement happens in the operation's
         // BitCount setter.
         operation.BitCount = bitCount;

         return operation;
      }

      /// <summary>
      /// Builds a 'Read Registers' request operation using the current builder settings.
      /// </summary>
      /// <param name="startingAddress">
      /// The MODBUS address of the first holding register or input register to read from in the slave's data table.
      /// </param>
      /// <param name="registerCount">
      /// The number of registers to read.  This must be a value between 1 and 125.
      /// </param>
      /// <returns>The request operation object.</returns>
      public ReadRegistersRequestOperation BuildReadRegistersRequest(
         ModbusDataAddress startingAddress, int registerCount)
      {
         ReadRegistersRequestOperation operation = new ReadRegistersRequestOperation(m_operationName);
         operation.CommunicationsController = m_slaveController;
         operation.SlaveAddress = m_slaveAddress;
         operation.ResponseTimeout = m_responseTimeout;

         operation.StartingAddress = startingAddress;
         // The 1 to 125 limit is left to the operation's RegisterCount setter.
         operation.RegisterCount = registerCount;

         return operation;
      }

      /// <summary>
      /// Builds a 'Write Single Bit' request operation using the current builder settings.
      /// </summary>
      /// <param name="bitAddress">
      /// The MODBUS address of the bit to write to in the slave's data table.  This address must be relative to the
      /// Coil data table.
      /// </param>
      /// <param name="valueToWrite">The value to write into the bit in the slave.</param>
      /// <returns>The request operation object.</returns>
      public WriteBitRequestOperation BuildWriteBitRequest(ModbusDataAddress bitAddress, bool valueToWrite)
      {
         WriteBitRequestOperation operation = new WriteBitRequestOperation(m_operationName);
         operation.CommunicationsController = m_slaveController;
         operation.SlaveAddress = m_slaveAddress;
         operation.ResponseTimeout = m_responseTimeout;

         // The setter on the operation throws ArgumentException unless the address lies in the
         // Coils table.
         operation.BitAddress = bitAddress;
         operation.ValueToWrite = valueToWrite;

         return operation;
      }

      /// <summary>
      /// Builds a 'Write Single Register' request operation using the current builder settings.
      /// </summary>
      /// <param name="registerAddress">
      /// The MODBUS address of the holding register to write to in the slave's data table.
      /// </param>
      /// <param name="valueToWrite">The value to write into the holding register.</param>
      /// <returns>The request operation object.</returns>
      public WriteRegisterRequestOperation BuildWriteRegisterRequest(
         ModbusDataAddress registerAddress, short valueToWrite)
      {
         WriteRegisterRequestOperation operation = new WriteRegisterRequestOperation(m_operationName);
         operation.CommunicationsController = m_slaveController;
         operation.SlaveAddress = m_slaveAddress;
         operation.ResponseTimeout = m_responseTimeout;

         // The address is not checked against the holding register table here.
         operation.RegisterAddress = registerAddress;
         operation.ValueToWrite = valueToWrite;

         return operation;
      }

      /// <summary>
      /// Builds a request operation using the an existing request packet as a template.
      /// </summary>
      /// <param name="request">The request packet to send to the slave.</param>
      /// <returns>The request operation object.</returns>
      public SendModbusRequestOperation BuildSendRequest(ModbusRequestMessagePacket request)
      {
         SendModbusRequestOperation operation = new SendModbusRequestOperation(m_operationName);
         operation.CommunicationsController = m_slaveController;
         operation.SlaveAddress = m_slaveAddress;
         operation.ResponseTimeout = m_responseTimeout;

         // The packet is handed over as given; its function code decides what the slave is asked
         // to do.
         operation.RequestPacket = request;

         return operation;
      }

      #endregion
   }
}
