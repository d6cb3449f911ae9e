/*
 * Checks whether a TCP connection to an address and port can be opened within a time limit. Detect
 * starts an asynchronous connect and waits for it on the calling thread while pumping UI messages
 * and tasks. It then closes the socket and reports whether it connected. A busy flag keeps a
 * nested call made during that wait from starting a second check.
 */
using System;
using System.Windows.Forms;
using System.Net;
using System.Net.Sockets;
using System.Threading;
using Bribelio.Core.Multitasking;

namespace Instrumentation.IO
{
    public class TcpHostDetector
    {
        public const int DefaultDetectionTimeout = 5000; // milliseconds

        #region Properties

        public bool IsBusy
        {
            get { return m_bIsBusy; }
        }
        private bool m_bIsBusy;

        public int Timeout
        {
            get { return m_iDetectTimeout; }
            set
            {
                // Values are clamped to the range 50 to 20000 ms, so setting 10 stores 50 and
                // setting 30000 stores 20000.
                if (value < 50)
                {
                    value = 50;
                }
                else if (value > 20000)
                {
                    value = 20000;
                }
                m_iDetectTimeout = value;
            }
        }
        private int m_iDetectTimeout;
        #endregion

        #region Constructor

        public TcpHostDetector()
        {
            m_bIsBusy = false;
            m_iDetectTimeout = DefaultDetectionTimeout;
        }
        #endregion

        public bool Detect(IPAddress ip, int iPort)
        {
            if (ip == null)
            {
                return false;
            }

            // A call made while a check is in progress, for example from a UI event pumped during
            // the wait, returns false at once.
            if (m_bIsBusy)
            {
                return false;
            }

            m_bIsBusy = true;
            bool bIsConnected = false;

            try
            {
                // The socket is an IPv4 TCP stream.
                Socket socket = new Socket(AddressFamily.InterNetwork, SocketType.Stream, ProtocolType.Tcp);
                IAsyncResult result = socket.BeginConnect(new IPEndPoint(ip, iPort), null, null);

                Ticks endTicksOut = Ticks.Now.AddMilliseconds(m_iDetectTimeout);
                // Polls every 10 ms until the connect completes or the timeout passes; errors from
                // pumped tasks or events are logged without ending the wait.
                while (result.IsCompleted == false && Ticks.Now.CompareTo(endTicksOut) < 0)
                {
                    Thread.Sleep(10);
                    try
                    {
                        TaskManager.ProcessAllTasks();
                        Application.DoEvents();
                    }
                    catch (Exception exception)
                    {
                        Logging.DiagnosticServices.Log(exception);
                    }
                }

                // If the timeout passes first, the connect is never ended and the socket is simply
                // closed, giving false. A refused connect throws from EndConnect, which is logged
                // and also gives false.
                if (result.IsCompleted == true)
                {
                    socket.EndConnect(result);
                    bIsConnected = socket.Connected;
                }

                if (bIsConnected)
                {
                    socket.Shutdown(SocketShutdown.Both);
                }

                socket.Close();
            }
            catch (Exception exception)
            {
                Logging.DiagnosticServices.Log(exception);
            }
            m_bIsBusy = false;
            return bIsConnected;
        }
    }
}
