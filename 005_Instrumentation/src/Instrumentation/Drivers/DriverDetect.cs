/*
 * Base for drivers that step through a range of addresses looking for instruments, sending one
 * query at a time. Start resets the address index to its first entry. Each Service call then sends
 * a connection timeout and the subclass's next command, and it blocks further sends until
 * OnResponse or OnTimeout clears the wait flag. In this class only a timeout advances the index.
 * Once the index stops being valid, or the connection fails, the driver stops and raises Finished.
 * Subclasses supply the query through GetNextCommand and report what they find through
 * RaiseDetectedInstrumentEvent.
 */
using System;
using System.Linq;
using DortaTra.DataStructures.Instrumentation.Drivers;
using System.Threading;

namespace Instrumentation.Drivers
{
    public abstract class DriverDetect : Driver
    {
        // Events
        // --------------------------------------------------------------------
        public event EventHandler<EventArgsDetectInstrumentAddress> DetectingInstrument;
        /// <summary>
        /// Not raised in this class; subclasses raise it through RaiseDetectedInstrumentEvent.
        /// </summary>
        public event EventHandler<EventArgsDetectInstrument> DetectedInstrument;
        /// <summary>
        /// Raised both when the address range is used up and on a connection failure, so a listener
        /// cannot tell the two apart from this event alone.
        /// </summary>
        public event EventHandler<EventArgs> Finished;
        // --------------------------------------------------------------------


        #region Member Variables

        // --------------------------------------------------------------------
        protected InstrumentAddressIndex m_indexAddress = new InstrumentAddressIndex();
        /// <summary>
        /// True between a successful send in Service and the next OnResponse, OnTimeout or
        /// OnConnectionFailure; while it is set, Service sends nothing.
        /// </summary>
        private Boolean m_bWaitingForResponse;
        /// <summary>
        /// The value placed in the connection-timeout message before every query; it is fixed at
        /// 300 by the constructor.
        /// </summary>
        private int m_iTimeout;

        /// <summary>
        /// Built on the first Service call and reused for every later query.
        /// </summary>
        private DriverMsgSetConnTimeout m_msgSetConnTimeout;
        // --------------------------------------------------------------------

        #endregion Member Variables

        #region Constructors

        // --------------------------------------------------------------------
        public DriverDetect()
            : this(null)
        {
        }

        public DriverDetect(ConfigDriver cfgDriver)
            : base(cfgDriver)
        {
            m_bWaitingForResponse = false;
            m_iTimeout = 300;
            m_msgSetConnTimeout = null;
        }
        // --------------------------------------------------------------------

        #endregion Constructors

        #region Public Driver Contract

        // --------------------------------------------------------------------
        public int[] SkipAddresses
        {
            get 
            {
                if (m_indexAddress == null)
                    return null;

                // Returns null when there is no index, so callers must handle null as well as an
                // empty array.
                return m_indexAddress.SkippedIndexes;
            }

            set 
            {
                // The set will fail if the index is null.

                if (m_indexAddress == null)
                    return;

                m_indexAddress.SkippedIndexes = value;
            }
        }

        /// <summary>
        /// Returns the progress as a whole percentage through integer division; a missing index or
        /// an empty or inverted range gives 0.
        /// </summary>
        public virtual int PercentDetected()
        {
            if (m_indexAddress == null)
                return 0;

            int iRange = m_indexAddress.MaxIndex - m_indexAddress.MinIndex;
            if (iRange <= 0)
                return 0;

            // Example: MinIndex 1, MaxIndex 33 and Index 8 give 800 / 32 = 25.
            return (m_indexAddress.Index * 100) / (iRange);
        }

        /// <summary>
        /// The base Start must succeed before the state becomes Running and the address index is
        /// rewound to its first entry.
        /// </summary>
        public override bool Start()
        {
            // This method initiates detection.

            if (!base.Start())
                return false;

            UpdateDriverState(DriverState.Running);

            if (m_indexAddress != null)
                m_indexAddress.First();

            return true;
        }

        /// <summary>
        /// Only sets the state, without raising Finished; Service and OnConnectionFailure raise
        /// Finished themselves after they call Stop.
        /// </summary>
        public override void Stop()
        {
            // This method halts detection.

            if (DriverState == DriverState.Stopped)
                return;

            UpdateDriverState(DriverState.Stopped);
        }

        public override bool Service()
        {
            // This method queries the next device in the address sequence.

            if (m_indexAddress == null)
                return false;

            // One query at a time: a second command is not sent until the first is answered or
            // times out.
            if (m_bWaitingForResponse)
                return false;

            // An invalid index means the range is done: Service stops the driver, raises Finished
            // and returns false, so later calls reach this branch again while the index stays
            // invalid.
            if (!m_indexAddress.IsValid())
            {
                // The address iterator is done.  Stop the driver.
                Stop();

                if (Finished != null)
                    Finished(this, EventArgs.Empty);
                  
                return false;
            }

            // A null command from the subclass skips this call without touching the index or the
            // wait flag.
            DriverMsgCommand cmd = GetNextCommand();
            if (cmd == null)
                return false;

            // Listeners receive the address index before the query goes out.
            if (DetectingInstrument != null)
                DetectingInstrument(this, new EventArgsDetectInstrumentAddress(m_indexAddress.Index));

            if (m_msgSetConnTimeout == null)
                m_msgSetConnTimeout = new DriverMsgSetConnTimeout(this.DriverID, null, m_iTimeout);
            
            // The timeout is sent before the command so that it applies to this query.
            SendMessage(m_msgSetConnTimeout);
            // The wait flag follows the send result, so a failed send leaves Service free to try
            // the same address on the next call.
            m_bWaitingForResponse = SendMessage(cmd);
            // Blocks the calling thread for half a second after each query, whether or not the
            // send succeeded.
            System.Threading.Thread.Sleep(500);

            return m_bWaitingForResponse;
        }

        /// <summary>
        /// Must return the query for the current address index; returning null makes Service skip
        /// that call.
        /// </summary>
        protected abstract DriverMsgCommand GetNextCommand();

        /// <summary>
        /// Clears only the wait flag; the index is not advanced here, so unless an override moves
        /// it, the next Service call asks GetNextCommand again for the same address.
        /// </summary>
        protected override void OnResponse(DriverMsgResponse msgResponse)
        {
            // This method receives a response from a device during the detection process.

            m_bWaitingForResponse = false;
        }

        protected override void OnTimeout(DriverMsgTimeout msgTimeout)
        {
            // A query timed out, it's time to move on to the next device.

            m_bWaitingForResponse = false;

            // Advancing on timeout is what moves detection past an address that did not answer.
            if (m_indexAddress != null)
                m_indexAddress.Next();
        }

        protected override void OnConnectionFailure(DriverMsgConnFailure msgConnFailure)
        {
            // A connection failure means an irrecoverable error.

            // Stop the detection process.
            m_bWaitingForResponse = false;
            // Clearing the flag before Stop leaves no query pending if the driver is started
            // again.
            Stop();

            //raise detection_finished event.
            if (Finished != null)
                Finished(this, EventArgs.Empty);
        }
        // --------------------------------------------------------------------

        protected virtual void RaiseDetectedInstrumentEvent(EventArgsDetectInstrument e)
        {
            // This method raises the DetectedInstrument event.

            if (DetectedInstrument != null)
                DetectedInstrument(this, e);
        }
        #endregion Public Driver Contract
    }
}
