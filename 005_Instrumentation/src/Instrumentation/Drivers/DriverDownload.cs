using System;
using DortaTra.DataStructures.Instrumentation.Drivers;

namespace Instrumentation.Drivers
{
    /// <summary>
    /// Sends queued commands one at a time; the head of the queue stays there until it is answered
    /// or given up on.
    /// </summary>
    public abstract class DriverDownload : Driver
    {
        // Events
        // --------------------------------------------------------------------
        public event EventHandler<EventArgs> Finished;
        public event EventHandler<EventArgs> Stopped;
        public event EventHandler<EventArgs> TimedOut;
        public event EventHandler<EventArgsDetectInstrument> DetectedInstrument;
        public event EventHandler<EventArgsDownloadLocationUnknown> DownloadedUnknownLocation;

        public event EventHandler<System.ComponentModel.CancelEventArgs> ClearingInstrumentData;
        // --------------------------------------------------------------------



        // Variables
        // --------------------------------------------------------------------
        protected int m_iInstrumentAddress;
        protected DriverMsgQueue m_qMessages;
        // --------------------------------------------------------------------



        // Constructors
        // --------------------------------------------------------------------
        public DriverDownload()
            : this(null)
        {
        }

        public DriverDownload(ConfigDriver cfgDriver)
            : base(cfgDriver)
        {
            // Defaults to address 1 until a caller sets InstrumentAddress.
            m_iInstrumentAddress = 1;

            m_qMessages = new DriverMsgQueue();
        }
        // --------------------------------------------------------------------



        // Methods
        // --------------------------------------------------------------------
        public int InstrumentAddress
        {
            get { return m_iInstrumentAddress; }
            set { m_iInstrumentAddress = value; }
        }

        public override bool Start()
        {
            if (m_qMessages == null)
                return false;

            if (!base.Start())
                return false;

            // Read the head before clearing, so a command that was sent but never answered can be
            // kept.
            DriverMsg msg = m_qMessages.Top;

            //clear out the queue and using the msg (command sent before driver stopped during earlier download operation
            //to reschedule that command so it can be sent in this download operation.

            //clear out the queue
            m_qMessages.Clear();
           
            // Only a sent command is kept; unsent ones are dropped along with the rest of the
            // queue.
            if (msg != null && msg.Tag != null && msg.Tag is DriverMsgTagDownload)
            {
                DriverMsgTagDownload tag = (DriverMsgTagDownload) msg.Tag;
                
                //reschedule the already sent (but not answered) command so it can be sent again at driver resume.
                
                if (tag.CommandWasSent)
                {
                    // Handlers and retries are reset, so the replayed command triggers no earlier
                    // callbacks and gives up on its first timeout.
                    tag.ResponseHandler = null;
                    tag.TimeoutHandler = null;
                    tag.Retries = 0;
                    tag.CommandWasSent = false;
                    m_qMessages.Push(msg);
                }
            }

            return true;
        }

        public override void Stop()
        {

            // Stoping leads to Idle in Service once the queue is empty, and Stopped is raised
            // there, not here.
            if (DriverState == DriverState.Stopped || DriverState == DriverState.Stopping)
                return;

            UpdateDriverState(DriverState.Stopping);

            DriverMsg msg = m_qMessages.Top;
            
            //clear out the send queue but remember the last unanswered command that may be needed as the first detect command when connect is restored.

            //clear out the queue
            m_qMessages.Clear();

            // The kept command stays at the head with CommandWasSent still true, so Service will
            // not resend it until Start requeues it.
            if (msg != null && msg.Tag != null && msg.Tag is DriverMsgTagDownload)
            {
                DriverMsgTagDownload tag = (DriverMsgTagDownload)msg.Tag;

                //reschedule the already sent (but not answered) command so it can be sent when we restart later.
                if (tag.CommandWasSent)
                {
                    tag.ResponseHandler = null;
                    tag.TimeoutHandler = null;
                    tag.Retries = 0;
                    m_qMessages.Push(msg);
                }
            }
        }

        public override bool Service()
        {
            // The downloader sends queries.
            // Any response resulting from a query will 
            // be raised back to the dispatcher through the
            // dispatcher provided Response delegate.

            if (m_qMessages == null)
                return false;

            // An empty queue in the Stoping state is the only place the driver reaches Idle and
            // raises Stopped.
            if (m_qMessages.Count <= 0)
            {
                if (DriverState == DriverState.Stopping)
                {
                    UpdateDriverState(DriverState.Stopped);

                    if (Stopped != null)
                        Stopped(this, EventArgs.Empty);
                }

                return false;
            }

            // get ref to top msg but don't pop it yet
            // Be sure it comes with a legit tag.
            DriverMsg msg;
            DriverMsgTagDownload tag = null;
            
            msg = m_qMessages.Top;
            if (msg != null && msg.Tag != null && msg.Tag is DriverMsgTagDownload)
                tag = (DriverMsgTagDownload) msg.Tag;

            // A message without a download tag cannot be scheduled, so it is dropped.
            if (msg == null || tag == null)
            {
                m_qMessages.Pop();
                return false;
            }

            // has the command already been sent?
            if (tag.CommandWasSent)
                return false;

            // Not time to send it yet?
            if (tag.SendTime.CompareTo(Ticks.Now) > 0)
                return false;

            // It's time!

            // Set the connection timeout.
            SendMessage(new DriverMsgSetConnTimeout(this.DriverID, null, tag.TimeoutInMilliseconds));

            // now send!
            tag.CommandWasSent = SendMessage(msg);

            // Did the driver fail to send it for some reason?
            if (!tag.CommandWasSent)
            {
                // A failed send of a command uses the timeout path, so it uses up a retry or stops
                // the driver.
                if (msg is DriverMsgCommand)
                    // Handle this just like a timeout.
                    OnTimeout(new DriverMsgTimeout(this.DriverID, null, (DriverMsgCommand)msg));                    
                else
                    // Just discard this msg.
                    m_qMessages.Pop();
            }

            return tag.CommandWasSent;
        }

        protected override void OnResponse(DriverMsgResponse msgResponse)
        {
            // A response was received in from a device during download

            // the message queue may be null if detect was called before 
            // download start().
            if (msgResponse == null || m_qMessages == null)
                return;

            // Pop the command that was sent.
            m_qMessages.Pop();

            // Raise the tag-specified response.
            DriverMsg mc = msgResponse.CommandSent;
            DriverMsgTagDownload tag;

            if (mc != null && mc.Tag != null && mc.Tag is DriverMsgTagDownload)
            {
                tag = (DriverMsgTagDownload)mc.Tag;

                if (tag.ResponseHandler != null)
                    tag.ResponseHandler(this, new EventArgsDriverMsgResponse(msgResponse));
            }

            // If there is another command waiting, apply any delay before it.
            mc = m_qMessages.Top;
            // The delay is applied relative to this response, not to when the next command was
            // queued.
            if (mc != null && mc.Tag != null && mc.Tag is DriverMsgTagDownload)
            {
                tag = (DriverMsgTagDownload)mc.Tag;

                if (tag.DelayInMilliseconds > 0)
                    tag.SendTime = Ticks.Now.AddMilliseconds(tag.DelayInMilliseconds);
            }
        }
        
        protected override void OnTimeout(DriverMsgTimeout msgTimeout)
        {
            // A command timed out.

            // Just in case this is called from a disconnected state.
            if (msgTimeout == null || m_qMessages == null)
                return;

            // Get a ref to the command set.
            DriverMsg mc;

            DriverMsgTagDownload tag = null;
            mc = m_qMessages.Top;
            if (mc != null && mc.Tag != null && mc.Tag is DriverMsgTagDownload)
                tag = (DriverMsgTagDownload)mc.Tag;

            if (mc == null || tag == null)
            {
                m_qMessages.Pop();
                return;
            }

            // Decrement retries.
            if (tag.Retries > 0)
            {
                // Try again.
                tag.Retries--;
                // Clearing the flag lets the next Service call resend the same head message.
                tag.CommandWasSent = false;
            }
            else
            {
                // Give up.
                m_qMessages.Clear();

                // Stop trying to communicate and notify the user.
                UpdateDriverState(DriverState.Stopping);
                if (TimedOut != null)
                    TimedOut(this, EventArgs.Empty);

                // bubble the timeout event to the start of download caller
                if (tag.TimeoutHandler != null)
                    tag.TimeoutHandler(this, new EventArgsDriverMsgTimeout(msgTimeout));
            }
        }

        protected override void OnConnectionFailure(DriverMsgConnFailure msgConnFailure)
        {
            // The connection failed.
            m_qMessages.Clear();

            // Stop trying to communicate and notify the user.
            UpdateDriverState(DriverState.Stopping);
            if (TimedOut != null)
                TimedOut(this, EventArgs.Empty);

        }

        protected void RaiseDetectedInstrumentEvent(EventArgsDetectInstrument e)
        {
            if (DetectedInstrument != null)
                DetectedInstrument(this, e);
        }

        protected void RaiseClearingInstrumentDataEvent(System.ComponentModel.CancelEventArgs e)
        {
            if (ClearingInstrumentData != null)
                ClearingInstrumentData(this, e);
        }

        protected void RaiseDownloadedUnkownLocationEvent(EventArgsDownloadLocationUnknown e)
        {
            if (DownloadedUnknownLocation != null)
                DownloadedUnknownLocation(this, e);
        }

        protected virtual void OnFinished()
        {
            if (Finished != null)
                Finished(this, EventArgs.Empty);
        }
        
        protected void QueueMessage(DriverMsg msg, int iCommandID, int iDelay, int iRetries, int iTimeout, ResponseHandler delResponseHandler, TimeoutHandler delTimeoutHandler)
        {
            QueueMessage(msg, iCommandID, iDelay, iRetries, iTimeout, delResponseHandler, delTimeoutHandler, null);
        }

        /// <summary>
        /// A queued message's delay counts from the previous response; only the first message
        /// counts its delay from now.
        /// </summary>
        protected void QueueMessage(DriverMsg msg, int iCommandID, int iDelay, int iRetries, int iTimeout, ResponseHandler delResponseHandler, TimeoutHandler delTimeoutHandler, Object objData)
        {
            // This method queues a message for delivery to the driver.

            // Verify a message wasn't queues before Sart().
            if (m_qMessages == null || msg == null)
                return;

            // The delay is a time after Start() that the message will be sent.
            Ticks ticksReady = Ticks.Now;
            // With an empty queue the delay goes straight into SendTime and is zeroed, so
            // OnResponse does not add it again.
            if (m_qMessages.Count <= 0)
            {
                if (iDelay > 0)
                    ticksReady = ticksReady.AddMilliseconds(iDelay);
                iDelay = 0;
            }

            // Create a tag for the message and queue it for delivery.
            DriverMsgTagDownload tag;
            tag = new DriverMsgTagDownload(iCommandID, ticksReady, iDelay, iRetries, iTimeout, 
                                             delResponseHandler, delTimeoutHandler, objData);

            //what if the creation of a tag fails for some reason?
            if (tag == null)
                return;
            
            // Overwrites any tag the message already carried.
            msg.Tag = tag;
            m_qMessages.Push(msg);
        }
        // --------------------------------------------------------------------
        public abstract int PercentDownloaded();
        // --------------------------------------------------------------------
    }
}
