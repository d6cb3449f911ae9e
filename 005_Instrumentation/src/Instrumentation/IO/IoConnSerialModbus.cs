/*
 * Runs Modbus ASCII over a serial port, building the port settings from the serial connection
 * config and attaching the port to the inherited slave controller. Opening and closing start
 * operations on the port and then block in WaitUntilConnectionIsReady. That method pumps UI
 * messages and tasks until the port's last operation stops executing. Settings are read from the
 * stored config again on each open.
 */
using System;
using System.Windows.Forms;
using System.Threading;
using DortaTra.DataStructures.Instrumentation.Drivers;
using DortaTra.Database.Instrumentation.IO;
using DortaTra.DataStructures.Instrumentation.IO;
using Bribelio.Core.Multitasking;
using Bribelio.Instrumentation;


namespace Instrumentation.IO
{
    public class IoConnSerialModbus : IoConnModbus
    {
        #region Members

        #region Private

        private MultitaskedComPortConnection m_comPort;

        #endregion

        #endregion

        #region Initialize and Cleanup

        public IoConnSerialModbus(ConfigConnSerial cfgConn) : base(cfgConn)
        {
            m_comPort = new MultitaskedComPortConnection();
            // Settings are applied before the port is attached to the controller and before any
            // open.
            ChangeComPortSettingsTo(cfgConn);

            // The port is framed as Modbus ASCII, and the response timeout is set to two seconds
            // again after the connection change.
            m_slaveController.ChangeConnection(m_comPort, Bribelio.Instrumentation.Modbus.ModbusProtocol.Ascii);
            m_slaveController.ResponseTimeout = TimeSpan.FromSeconds(2);
        }

        public override void Dispose()
        {
            // The port is disposed before the base, which then disposes the slave controller.
            m_comPort.Dispose();
            base.Dispose();
        }

        #endregion

        #region Open/Close Functions

        protected override bool OnOpen()
        {
            if(IsOpen() == true)
                return true;

            ChangeComPortSettingsTo((ConfigConnSerial)m_cfgConn);
            // Open only starts an operation; the wait below lets it finish before its result is
            // checked.
            var result = m_comPort.Open();
            WaitUntilConnectionIsReady();
            if (result.Result.HasFailed)
            {
                Logging.DiagnosticServices.Log(result.Result.Message);
            }
            // The outcome reported is the port state after the wait; a failed operation is only
            // logged.
            return IsOpen();
        }

        protected override void OnClose()
        {
            if(IsOpen() == false)
                return;

            // Waiting first lets any running operation end before the close starts, and waiting
            // again lets the close itself finish.
            WaitUntilConnectionIsReady();
            var result = m_comPort.Close();
            WaitUntilConnectionIsReady();
            if (result.Result.HasFailed)
            {
                Logging.DiagnosticServices.Log(result.Result.Message);
            }
        }

        #endregion

        #region Helper Functions

        private void ChangeComPortSettingsTo(ConfigConnSerial cfgConn)
        {
            if (cfgConn == null)
                return;

            if (m_comPort == null)
                return;

            // Change settings if a valid connection was given
            var settings = new ComPortSettings();
            settings.PortName = ComPortServices.GetPortNameFrom(cfgConn.ComPort);
            settings.BaudRate = cfgConn.BaudRate.ToInteger;
            settings.DataBits = cfgConn.DataBits;

            // Only a value of 2 selects two stop bits; every other value falls back to one.
            if (cfgConn.StopBits == 2)
                settings.StopBits = Bribelio.Instrumentation.StopBits.Two;
            else
                settings.StopBits = Bribelio.Instrumentation.StopBits.One;

            // Even and Odd map directly, and any other parity setting becomes no parity.
            if (cfgConn.Parity.ID == ParityID.Even)
                settings.Parity = Bribelio.Instrumentation.Parity.Even;
            else if (cfgConn.Parity.ID == ParityID.Odd)
                settings.Parity = Bribelio.Instrumentation.Parity.Odd;
            else
                settings.Parity = Bribelio.Instrumentation.Parity.None;

            // An open port is closed for the change and reopened afterwards so the new settings
            // reach a live connection; a closed port stays closed.
            bool bReopen = m_comPort.IsConnectionOpen;
            if (bReopen)
            {
                Close();
            }
            m_comPort.ChangeSettings(settings);
            if (bReopen)
            {
                Open();
            }

        }

        protected void WaitUntilConnectionIsReady()
        {
            if (m_comPort == null)
                return;

            // The loop has no time limit of its own and ends only when the last operation stops
            // executing. Each pass sleeps 10 ms, pumps UI messages, polls the port and runs all
            // tasks, so the calling thread blocks while other UI events can still run.
            while (m_comPort.LastOperation != null && m_comPort.LastOperation.IsExecuting)
            {
                Thread.Sleep(10);
                Application.DoEvents();
                m_comPort.PollExecution();
                TaskManager.ProcessAllTasks();
            }

        }

        #endregion
       
        protected override void OnConnectionFailure(string sErrorMessage)
        {
            // Every failure is reported with the COM-port failure text, whatever message is passed
            // in.
            base.OnConnectionFailure(DortaTra.Core.Strings.LogConnectionComPortFailure);
        }

        public override bool HandleMessage(DriverMsg msg)
        {
            if(msg == null)
                return false;

            if (base.HandleMessage(msg))
                return true;

            if(IsReadyForDriver(msg.DriverID) == false)
                return false;

            if(msg is DriverMsgSetConnConfig)
            {
                DriverMsgSetConnConfig cfgMesssage = (DriverMsgSetConnConfig)msg;
                if(cfgMesssage.Config != null)
                {
                    if (Config.Equals(cfgMesssage.Config) == false)
                    {
                        WaitUntilConnectionIsReady();
                        Config = (ConfigConn) cfgMesssage.Config.Clone();
                    }

                    SendMessage(new DriverMsgResponse(msg.DriverID, msg.Tag, cfgMesssage));
                }
                return true;
            }
            return false;
        }
    }
}
