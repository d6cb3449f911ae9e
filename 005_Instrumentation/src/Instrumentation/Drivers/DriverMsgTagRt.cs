/*
 * Describes one command together with its timing: a send time, a delay, a retry count and a
 * timeout, plus handlers for a response or a timeout and a caller-supplied tag. CommandWasSent
 * starts false and changes only through its setter. The delay, retry and timeout setters clamp
 * their input, but the constructor stores its arguments exactly as given.
 */
using DortaTra.DataStructures.Instrumentation.Drivers;

namespace Instrumentation.Drivers
{
    public class DriverMsgTagRt
    {
        private int m_iCommandID;
        private Ticks m_tksSendTime;
        private int m_iDelay;
        private int m_iRetries;
        private int m_iTimeout;
        private bool m_bWasSent;
        private ResponseHandler m_delResponseHandler;
        private TimeoutHandler m_delTimeoutHandler;
        private object m_objTag;

        /// <summary>
        /// Defaults are command ID -1, send time now, no delay, no retries, a 500 ms timeout, no
        /// handlers and no tag.
        /// </summary>
        public DriverMsgTagRt()
            : this(-1, Ticks.Now, 0, 0, 500, null, null, null)
        {
        }

        /// <summary>
        /// Arguments go straight into the fields, so a negative delay or retry count, or a timeout
        /// under 50, is kept here even though the setters would raise it.
        /// </summary>
        public DriverMsgTagRt(int iCommandID, Ticks tksSendTime, int iDelay, int iRetries, int iTimeout,
            ResponseHandler delResponseHandler, TimeoutHandler delTimeoutHandler, object objTag)
        {
            m_iCommandID = iCommandID;
            m_tksSendTime = tksSendTime;
            m_iDelay = iDelay;
            m_iRetries = iRetries;
            m_iTimeout = iTimeout;
            m_delResponseHandler = delResponseHandler;
            m_delTimeoutHandler = delTimeoutHandler;
            m_objTag = objTag;

            m_bWasSent = false;
        }

        public int CommandID
        {
            get
            {
                return m_iCommandID;
            }
            set
            {
                m_iCommandID = value;
            }
        }

        public bool CommandWasSent
        {
            get
            {
                return m_bWasSent;
            }
            set
            {
                m_bWasSent = value;
            }
        }

        public Ticks SendTime
        {
            get
            {
                return m_tksSendTime;
            }
            set
            {
                m_tksSendTime = value;
            }
        }

        public int DelayInMilliseconds
        {
            get
            {
                return m_iDelay;
            }
            set
            {
                // A negative delay is stored as 0.
                if (value < 0)
                {
                    value = 0;
                }
                m_iDelay = value;
            }
        }

        public int TimeoutInMilliseconds
        {
            get
            {
                return m_iTimeout;
            }
            set
            {
                // Floors the timeout at 50 ms: setting 10 stores 50, while setting 500 stores 500.
                if (value < 50)
                {
                    value = 50;
                }
                m_iTimeout = value;
            }
        }

        public int Retries
        {
            get
            {
                return m_iRetries;
            }
            set
            {
                // A negative retry count is stored as 0.
                if (value < 0)
                {
                    value = 0;
                }
                m_iRetries = value;
            }
        }

        public ResponseHandler ResponseHandler
        {
            get
            {
                return m_delResponseHandler;
            }
            set
            {
                m_delResponseHandler = value;
            }
        }

        public TimeoutHandler TimeoutHandler
        {
            get
            {
                return m_delTimeoutHandler;
            }
            set
            {
                m_delTimeoutHandler = value;
            }
        }

        public object Tag
        {
            get
            {
                return m_objTag;
            }
            set
            {
                m_objTag = value;
            }
        }
    }
}
