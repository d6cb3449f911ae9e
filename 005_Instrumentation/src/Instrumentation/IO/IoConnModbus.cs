/*
 * Carries Modbus driver messages to a Modbus slave controller and turns each finished request back
 * into a driver reply. HandleMessage stores the command in m_lastModbusCommand and starts the
 * matching read or write on the controller. When the controller raises EndedOperation, the handler
 * builds the reply from that stored command and the request result. A subclass attaches the actual
 * connection to the shared protected controller, and the subclass's OnOpen and OnClose are reused
 * here to reopen a busy port.
 */
using System;
using DortaTra.DataStructures.Instrumentation.Drivers;
using DortaTra.DataStructures.Instrumentation.IO;
using Bribelio.Core.Operations;
using Bribelio.Instrumentation;
using Bribelio.Instrumentation.Modbus;
using Instrumentation.Protocols.Modbus;
using ModbusExceptionCode = Bribelio.Instrumentation.Modbus.ModbusExceptionCode;

namespace Instrumentation.IO
{
    public abstract class IoConnModbus : IoConn
    {
        #region Members

        #region Protected

        /// <summary>
        /// Shared with subclasses, which attach the port connection to it; its two-second response
        /// timeout holds until a DriverMsgSetConnTimeout changes it.
        /// </summary>
        protected ModbusSlaveController m_slaveController;
        /// <summary>
        /// Only the latest command is kept, so each reply is built from whichever command was sent
        /// last; a new command must not start before the previous request has ended, or the earlier
        /// result would be answered against the newer command.
        /// </summary>
        private DriverMsgCommandModbus m_lastModbusCommand;

        #endregion

        #endregion

        #region Initialize and Cleanup

        protected IoConnModbus(ConfigConn cfgConn)
            : base(cfgConn)
        {
            m_slaveController = new ModbusSlaveController {ResponseTimeout = TimeSpan.FromSeconds(2)};
            m_lastModbusCommand = null;

            // Results arrive only through this event, so every Modbus reply to the driver is sent
            // from the handler rather than from HandleMessage.
            m_slaveController.EndedOperation += m_slaveController_EndedOperation;
        }

        public override void Dispose()
        {
            // The controller is disposed before the base connection is torn down.
            m_slaveController.Dispose();
            base.Dispose();
        }

        #endregion

        #region Properties

        public override ConnectionState State
        {
            get { return m_slaveController.ConnectionState; }
        }

        protected override bool IsBusy
        {
            get
            {
                // Before a subclass attaches a connection there is nothing to be busy with, so
                // false is returned.
                if (m_slaveController.Connection == null)
                    return false;

                return m_slaveController.Connection.IsExecutingTransaction;
            }
        }

        #endregion
        
        #region Message handling functions

        public override bool HandleMessage(DriverMsg msg)
        {
            if (msg == null)
                return false;

            // Messages the base connection understands are taken first; the Modbus handling below
            // runs only for the rest, and only once the connection is ready for the sending
            // driver.
            if (base.HandleMessage(msg))
                return true;

            if (!IsReadyForDriver(msg.DriverID))
                return false;

            if(msg is DriverMsgCommandModbusReadRegs)
            {
                DriverMsgCommandModbusReadRegs modbusCommand = (DriverMsgCommandModbusReadRegs)msg;

                // Stored before the request starts so that the EndedOperation handler has the
                // command when the result comes back.
                m_lastModbusCommand = modbusCommand;
                // The command's Modicon-style address is converted to the controller's address
                // form; the handler logs the result's starting address converted back to Modicon
                // form.
                m_slaveController.ReadRegisters((int)modbusCommand.DeviceAddress, ModbusDataAddress.FromModiconAddress(modbusCommand.DataAddress), modbusCommand.ReadCount);
                return true;
            }

            if(msg is DriverMsgCommandModbusWriteReg)
            {
                DriverMsgCommandModbusWriteReg modbusCommand = (DriverMsgCommandModbusWriteReg)msg;

                m_lastModbusCommand = modbusCommand;

                m_slaveController.WriteRegister((int)modbusCommand.DeviceAddress, ModbusDataAddress.FromModiconAddress(modbusCommand.DataAddress), modbusCommand.WriteValue);

                return true;
            }

            if(msg is DriverMsgCommandModbusReadBits)
            {
                DriverMsgCommandModbusReadBits modbusCommand = (DriverMsgCommandModbusReadBits)msg;

                m_lastModbusCommand = modbusCommand;
                m_slaveController.ReadBits((int)modbusCommand.DeviceAddress, ModbusDataAddress.FromModiconAddress(modbusCommand.DataAddress), modbusCommand.ReadCount);

                return true;
            }

            if(msg is DriverMsgCommandModbusWriteBit)
            {
                DriverMsgCommandModbusWriteBit modbusCommand = (DriverMsgCommandModbusWriteBit)msg;

                m_lastModbusCommand = modbusCommand;
                m_slaveController.WriteBit((int)modbusCommand.DeviceAddress, ModbusDataAddress.FromModiconAddress(modbusCommand.DataAddress), modbusCommand.WriteValue);

                return true;
            }

            // Any other Modbus command type is logged as not supported and still counted as
            // handled, so no request is started and no reply is sent for it.
            if (msg is DriverMsgCommandModbus)
            {
                Logging.DiagnosticServices.Log(new NotSupportedException(msg.GetType().FullName));
                return true;
            }

            if (msg is DriverMsgSetConnTimeout)
            {
                DriverMsgSetConnTimeout timeoutMessage = (DriverMsgSetConnTimeout) msg;
                // The value is read as milliseconds, so 500 gives a half-second wait for each
                // response.
                m_slaveController.ResponseTimeout = TimeSpan.FromMilliseconds(timeoutMessage.TimeoutInMilliseconds);
                return true;
            }

            if (msg is DriverMsgSetConnConfig)
            {
                DriverMsgSetConnConfig cfgMessage = (DriverMsgSetConnConfig)msg;

                if (cfgMessage.Config != null)
                {
                    // A clone is stored so later changes to the message's config object don't
                    // reach this connection; with a null config the message is consumed without a
                    // reply.
                    Config = (ConfigConn) cfgMessage.Config.Clone();

                    // The reply keeps the request's tag, unlike the Modbus replies built in the
                    // handler, which pass null.
                    SendMessage(new DriverMsgResponse(msg.DriverID, msg.Tag, cfgMessage));
                }
                return true;
            }

            return false;
        }

        #endregion

        #region Modbus Errors

        /// <summary>
        /// Turns the finished request into at most one outcome, checked in this order: success, a
        /// Modbus exception code from the device, a port that is down, a busy port, and otherwise a
        /// timeout. The stored command is not cleared afterwards, so it stays in place until the
        /// next command replaces it.
        /// </summary>
        void m_slaveController_EndedOperation(object sender, ExecutionStatusEventArgs e)
        {
            ModbusRequestResult result = e.Status.Result as ModbusRequestResult;
            if (result == null || m_lastModbusCommand == null)
            {
                // should never happen if driver is following start request confirmation pattern
                Logging.DiagnosticServices.Log(new InvalidOperationException());
                return;
            }

            if (result.HasSucceeded == true)
            {
                // A register result means a register read; its values are copied into an array for
                // the reply.
                if (result is ModbusRegisterRequestResult)
                {
                    ModbusRegisterRequestResult peResult = (ModbusRegisterRequestResult)result;
                    DriverMsgResponseModbusReadRegs msg = new DriverMsgResponseModbusReadRegs(m_lastModbusCommand.DriverID, null, m_lastModbusCommand, peResult.Registers.ToArray());

                    Logging.DiagnosticServices.LogDebug(String.Format("Send Message  (Modbus Read) - Driver ID: {0}, Modbus Register: {1}, Register Count: {2}", msg.CommandSent.DriverID, peResult.Registers.StartingAddress.ToModiconAddress(), peResult.Registers.Count));
                    SendMessage(msg);
                    return;
                }
                else if (result is ModbusBitRequestResult)
                {
                    // A bit result means a bit read; the bits go to the driver as an array.
                    ModbusBitRequestResult peResult = (ModbusBitRequestResult)result;
                    DriverMsgResponseModbusReadBits msg = new DriverMsgResponseModbusReadBits(m_lastModbusCommand.DriverID, null, m_lastModbusCommand, peResult.Bits.ToArray());

                    SendMessage(msg);
                    return;
                }
                else
                {
                    // Other successful results get a plain response that only echoes the command;
                    // the debug log labels this case as a write.
                    DriverMsgResponse msg = new DriverMsgResponse(m_lastModbusCommand.DriverID, null, m_lastModbusCommand);
                    Logging.DiagnosticServices.LogDebug(String.Format("Send Message (Modbus Write) - Driver ID: {0}, Modbus Register: {1}", msg.DriverID, m_lastModbusCommand.DataAddress));
                    SendMessage(msg);
                    return;
                }
            }

            // The device exception code is checked before any communications error, so it decides
            // the reply even when a communications error is also set.
            if (result.ExceptionCode.Equals(ModbusExceptionCode.None) == false)
            {
                // A gateway reporting that the target did not respond is answered as a timeout,
                // the same as an unanswered request, rather than as a Modbus exception.
                if (result.ExceptionCode.Equals(ModbusExceptionCode.GatewayTargetDeviceFailedToRespond))
                {
                    DriverMsgTimeout msg = new DriverMsgTimeout(m_lastModbusCommand.DriverID, null, m_lastModbusCommand);
                    SendMessage(msg);
                    return;
                }

                else
                {
                    // Every other exception code is passed to the driver as its numeric value.
                    DriverMsgResponseModbusException msg = new DriverMsgResponseModbusException(m_lastModbusCommand.DriverID, null, m_lastModbusCommand, result.ExceptionCode.NumericValue);
                    SendMessage(msg);
                    return;
                }
            }
            
            // A connection that is down means the port itself failed, so the connection is reported
            // failed and no reply goes to the driver.
            if (result.Communications.Error == CommunicationsError.ConnectionDown)
            {
                OnConnectionFailure(DortaTra.Core.Strings.LogConnectionComPortFailure);
                return;
            }
            
            // For a busy connection the port is closed and reopened inside one transaction so no other
            // request runs between the two steps; if the port is open afterwards the driver gets a
            // timeout and can retry, otherwise the connection fails.
            if (result.Communications.Error == CommunicationsError.ConnectionBusy)
            {
                // The using block disposes the transaction even if closing or reopening throws.
                using (var transaction = m_slaveController.Connection.BeginTransaction("Re-open"))
                {
                    OnClose();
                    OnOpen();
                    transaction.Complete();
                }

                if (m_slaveController.IsConnectionOpen)
                {
                    DriverMsgTimeout msg = new DriverMsgTimeout(m_lastModbusCommand.DriverID, null, m_lastModbusCommand);
                    SendMessage(msg);
                }
                else
                {
                    OnConnectionFailure(DortaTra.Core.Strings.LogConnectionCantConnect);
                }

                return;
            }

            // All other error
            DriverMsgTimeout timeoutMsg = new DriverMsgTimeout(m_lastModbusCommand.DriverID, null, m_lastModbusCommand);
            // Any remaining failure, with no exception code and neither a down nor a busy port, is
            // reported to the driver as a timeout.
            SendMessage(timeoutMsg);
        }

        #endregion
    }
}
