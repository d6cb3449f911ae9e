/*
 * Runs Modbus over TCP for the slave controller inherited from IoConnModbus. The constructor
 * points one TCP connection at the configured endpoint and hands it to the controller in TCP mode.
 * Opening reapplies the endpoint, probes the host with TcpHostDetector, then opens the socket.
 * Open and close both block in WaitUntilConnectionIsReady, and the open state is read back from
 * base.IsOpen().
 */
using System;
using System.Net;
using DortaTra.Core;
using DortaTra.Database.Instrumentation.IO;
using Bribelio.Core;
using Bribelio.Core.Multitasking;
using Bribelio.Core.Operations;
using Bribelio.Core.Transactions;
using Bribelio.Instrumentation;
using Bribelio.Instrumentation.Modbus;

namespace Instrumentation.IO
{
    public class IoConnEthernetModbus : IoConnModbus
    {
        private MultitaskedTcpPortConnection m_tcpConnection;

        public IoConnEthernetModbus(ConfigConnEthernet cfgConn)
            : base(cfgConn)
        {
            // The connection must be created before ChangeNetworkSettingsTo, which returns early
            // while the connection is null.
            this.m_tcpConnection = new MultitaskedTcpPortConnection();

            this.ChangeNetworkSettingsTo(cfgConn);
            m_slaveController.ChangeConnection(this.m_tcpConnection, ModbusProtocol.Tcp);
            this.m_slaveController.ResponseTimeout = TimeSpan.FromSeconds(2);
        }

        public override void Dispose()
        {
            this.m_tcpConnection.Dispose();

            base.Dispose();
        }

        protected override Boolean OnOpen()
        {
            if (base.IsOpen())
            {
                return true;
            }

            // Reapplying the endpoint on each open picks up configuration changes made since
            // construction.
            var cfgConn = (DortaTra.Database.Instrumentation.IO.ConfigConnEthernet)this.m_cfgConn;
            this.ChangeNetworkSettingsTo(cfgConn);

            TransactionScope transaction = null;
            try
            {
                // Only create transaction if TCP connection isn't currently executing one.
                if (this.m_tcpConnection.IsNotExecutingTransaction)
                {
                    // When the connection is already inside a transaction, the probe runs without
                    // its own one, so nothing is completed or disposed here.
                    transaction = this.m_tcpConnection.BeginTransaction("Open");
                }

                var detector = new TcpHostDetector();

                // An unreachable host ends the open with false before the socket is opened; the
                // finally block still disposes the uncompleted transaction.
                if (!detector.Detect(cfgConn.IPAddress, cfgConn.Port))
                {
                    return false;
                }


                if (transaction != null)
                {
                    transaction.Complete();
                }
            }
            catch (Exception exc)
            {
                // Probe exceptions are only logged; execution falls through and opens the
                // connection anyway.
                Logging.DiagnosticServices.Log(exc);
            }
            finally
            {
                if (transaction != null)
                {
                    transaction.Dispose();
                }
            }

            IExecutionStatus status = this.m_tcpConnection.Open();

            // The status is examined only after the pending open finishes; failures are logged,
            // not thrown.
            this.WaitUntilConnectionIsReady();

            if (status.Result.HasFailed)
            {
                Logging.DiagnosticServices.Log(status.Result.Message);
            }

            return base.IsOpen();
        }

        protected override void OnClose()
        {
            if (!base.IsOpen())
            {
                return;
            }

            this.WaitUntilConnectionIsReady();

            IExecutionStatus status = this.m_tcpConnection.Close();

            this.WaitUntilConnectionIsReady();

            if (status.Result.HasFailed)
            {
                Logging.DiagnosticServices.Log(status.Result.Message);
            }

        }

        private void ChangeNetworkSettingsTo(ConfigConnEthernet cfgConn)
        {
            if (cfgConn == null)
            {
                return;
            }

            if (this.m_tcpConnection == null)
            {
                return;
            }

            // A closed connection just takes the new endpoint; an open one is closed and reopened
            // around the change.
            Boolean isConnOpen = this.m_tcpConnection.IsConnectionOpen;
            if (isConnOpen)
            {
                base.Close();
            }

            var endpoint = new IPEndPoint(cfgConn.IPAddress, cfgConn.Port);
            this.m_tcpConnection.ChangeSettings(endpoint);

            if (isConnOpen)
            {
                base.Open();
            }
        }

        protected void WaitUntilConnectionIsReady()
        {
            if (this.m_tcpConnection == null)
            {
                return;
            }

            // There is no timeout: the loop ends only when LastOperation is null or no longer
            // executing. Each 10 ms pass pumps Windows Forms messages, calls PollExecution and
            // runs TaskManager, so the pending operation can progress while the caller blocks.
            while (this.m_tcpConnection.LastOperation != null && this.m_tcpConnection.LastOperation.IsExecuting)
            {
                System.Threading.Thread.Sleep(10);
                System.Windows.Forms.Application.DoEvents();
                this.m_tcpConnection.PollExecution();
                TaskManager.ProcessAllTasks();
            }
        }

        protected override void OnConnectionFailure(String sErrorMessage)
        {
            base.OnConnectionFailure(Strings.LogConnectionNetworkFailure);
        }
    }
}
