#region Imports

using System;
using System.Collections;
using System.Collections.Generic;
using System.Linq;

using Logging;

using Bribelio.Core.Collections;

using DortaTra.Core;
using DortaTra.DataStructures.DataSets;
using DortaTra.DataStructures.Instrumentation.Devices;
using DortaTra.DataStructures.Instrumentation.Drivers;
using DortaTra.DataStructures.Locations;

using DortaTra.Database;
using DortaTra.Database.DataSets;
using DortaTra.Database.Instrumentation;
using DortaTra.Database.Instrumentation.Devices;
using DortaTra.Database.Instrumentation.Drivers;
using DortaTra.Database.Locations;

using Instrumentation;
using Instrumentation.Drivers;
using Instrumentation.Protocols.Lorledor;
using Instrumentation.Protocols.Modbus;

#endregion

namespace DortaTra.Instrumentation.Drivers
{
    /// <summary>
    /// Represents a Modbus real-time driver.
    /// </summary>
    public abstract class DriverRtModbus : DriverRt
    {
        #region constants

        /// <summary>
        /// Limits the number of instruments that are polled for 1-sec data updates.
        /// </summary>
        public const int ONE_SEC_DATA_UPDATE_MAX_INSTRUMENTS = 1;

        /// <summary>
        /// Limits the number of instruments that are polled for 30-sec sample updates.
        /// </summary>
        public const int SUB_30_SEC_SAMPLE_MAX_INSTRUMENTS = 10;

        /// <summary>
        /// The default response timeout for an instrument.
        /// </summary>
        public const int TIMEOUT_DEFAULT_MS = 4000;

        /// <summary>
        /// The multiple of the response timeout on a retry.
        /// </summary>
        public const int TIMEOUT_MULTIPLE_ON_RETRY = 2;

        #endregion

        #region protected members

        /// <summary>
        /// Represents a queue of messages.
        /// </summary>
        protected DriverMsgQueue m_qMessages;

        /// <summary>
        /// Indicates whether the instrument clock should be updated.
        /// </summary>
        protected bool m_bUpdateClock;

        /// <summary>
        /// Represents the message builder.
        /// </summary>
        protected LorledorStarModbusMsgBuilder m_msgBuilder;

        /// <summary>
        /// Represents an array of data input settings.
        /// </summary>
        protected InstrumentDataInputSettings[] m_inputCumulativeParticleChannels = new InstrumentDataInputSettings[16];

        /// <summary>
        /// Represents an array of data input settings.
        /// </summary>
        protected InstrumentDataInputSettings[] m_inputCumulativeNormalizedParticleChannels = new InstrumentDataInputSettings[16];

        /// <summary>
        /// Represents an array of data input settings.
        /// </summary>
        protected InstrumentDataInputSettings[] m_inputDifferentialParticleChannels = new InstrumentDataInputSettings[16];

        /// <summary>
        /// Represents an array of data input settings.
        /// </summary>
        protected InstrumentDataInputSettings[] m_inputIAQMassConcentrationChannels = new InstrumentDataInputSettings[16];

        /// <summary>
        /// Represents an array of data input settings.
        /// </summary>
        protected InstrumentDataInputSettings[] m_inputSummationParticleChannels = new InstrumentDataInputSettings[16];

        /// <summary>
        /// Represents an array of data input settings.
        /// </summary>
        protected InstrumentDataInputSettings[] m_inputAnalogChannels = new InstrumentDataInputSettings[16];

        /// <summary>
        /// Indicates whether the location names are being halved.
        /// </summary>
        protected bool m_bAreLocationNamesHalved;

        /// <summary>
        /// Represents the sample time input settings.
        /// </summary>
        protected InstrumentDataInputSettings m_inputSampleTime;

        /// <summary>
        /// Represents the sample volume input settings.
        /// </summary>
        protected InstrumentDataInputSettings m_inputSampleVolume;

        /// <summary>
        /// Represents an array of particle mass values, to which multi-channel particles may be added.
        /// </summary>
        protected double[] m_ParticleMass = new double[16];

        /// <summary>
        /// Indicates whether the instrument is connected via a remote CEMS.
        /// </summary>
        protected bool m_ConnectedViaRemoteCEMS;

        /// <summary>
        /// Represents an array of data buffer records.
        /// </summary>
        protected ArrayList m_BufferArrayList = new ArrayList();

        /// <summary>
        /// Represents the number of data buffer records.
        /// </summary>
        protected short m_NumberOfBufferRecords;

        /// <summary>
        /// Represents the data buffer index.
        /// </summary>
        protected short m_RecordIndex;

        /// <summary>
        /// Represents the number of data buffer records on the last poll.
        /// </summary>
        protected short m_LastRecordCount;

        /// <summary>
        /// Represents the number of data buffer records saved.
        /// </summary>
        protected int m_NumberOfBufferRecordsSaved;

        /// <summary>
        /// Represents the data buffer download delay.
        /// </summary>
        protected int m_BufferDownloadDelay;

        /// <summary>
        /// Represents the data timestamp of the first record downloaded from the data buffer.
        /// </summary>
        protected DateTime m_BufferFirstRecordTime;

        /// <summary>
        /// Represents the last real-time data record timestamp.
        /// </summary>
        protected DateTime? m_LastRTRecordTimeStamp;

        /// <summary>
        /// Represents the last data buffer record timestamp.
        /// </summary>
        protected DateTime m_LastBufferRecordTimeStamp;

        /// <summary>
        /// Represents the last real-time data check timestamp.
        /// </summary>
        protected DateTime? m_LastRealTimeDataCheck;

        /// <summary>
        /// Indicates whether an old data record should be cached from the data buffer download.
        /// </summary>
        protected bool m_CacheOldDataRecord;

        /// <summary>
        /// Indicates whether the data buffer is full.
        /// </summary>
        protected bool m_BufferIsFull;

        /// <summary>
        /// Indicates whether a portable instrument is being used.
        /// </summary>
        protected bool m_PortableUsage;

        /// <summary>
        /// Indicates whether a manifold instrument controller is being used.
        /// </summary>
        protected bool m_ManifoldController;

        /// <summary>
        /// Indicates whether the instrument is recording 1-sec data.
        /// </summary>
        protected bool m_OneSecondDataRecording;

        /// <summary>
        /// Represents a summation helper for multi-channel particles.
        /// </summary>
        protected Summation m_SummationObj = null;

        #endregion

        #region protected delegates

        /// <summary>
        /// Represents a response handler.
        /// </summary>
        protected ResponseHandler m_delResponseInit;

        /// <summary>
        /// Represents a response handler.
        /// </summary>
        protected ResponseHandler m_delResponseRunning;

        /// <summary>
        /// Represents a response handler.
        /// </summary>
        protected ResponseHandler m_delResponseStopping;

        /// <summary>
        /// Represents a response handler.
        /// </summary>
        protected ResponseHandler m_delResponseDeviceInfo;

        /// <summary>
        /// Represents a response handler.
        /// </summary>
        protected ResponseHandler m_delResponseData;

        /// <summary>
        /// Represents a timeout handler.
        /// </summary>
        protected TimeoutHandler m_delTimeoutRestart;

        /// <summary>
        /// Represents a timeout handler.
        /// </summary>
        protected TimeoutHandler m_delTimeoutStop;

        /// <summary>
        /// Represents a response handler.
        /// </summary>
        protected ResponseHandler m_delResponseDataBuffer;

        /// <summary>
        /// Represents a response handler.
        /// </summary>
        protected ResponseHandler m_delResponseBufferDownload;

        #endregion

        #region public constructors

        /// <summary>
        /// Initializes a new instance of the DriverRtModbus class.
        /// </summary>
        public DriverRtModbus() : this(null)
        {
            // This constructor first runs the one taking a config, which creates the queue and
            // status. Only this path also builds the per-channel input settings and their units.
            m_msgBuilder = new LorledorStarModbusMsgBuilder();
            m_bUpdateClock = false;

            m_ConnectedViaRemoteCEMS = false;
            m_NumberOfBufferRecords = 0;
            m_RecordIndex = -1;
            m_BufferArrayList.Clear();

            m_LastRTRecordTimeStamp = null;
            m_CacheOldDataRecord = false;
            m_LastRecordCount = 0;
            m_BufferIsFull = false;
            m_LastRealTimeDataCheck = null;
            m_NumberOfBufferRecordsSaved = 0;
            m_PortableUsage = false;
            m_BufferDownloadDelay = 0;
            m_ManifoldController = false;

            m_inputSampleTime = new InstrumentDataInputSettings();
            m_inputSampleTime.Enabled = true;
            m_inputSampleTime.DataType = DataTypes.SampleTime;

            m_inputSampleVolume = new InstrumentDataInputSettings();
            m_inputSampleVolume.Enabled = true;
            m_inputSampleVolume.DataType = DataTypes.SampleVolume;
            m_inputSampleVolume.Units = UnitTypes.FeetCubed;
            m_inputSampleVolume.VirtualFlag = true;

            InstrumentDataInputSettings inputParticle;
            // Each array holds 16 channels to match the 16 register pairs read in GetDataEnables.
            // Channel inputs start disabled until the instrument reports them.
            for (int i = 0; i < m_inputCumulativeParticleChannels.Length; i++)
            {
                inputParticle = new InstrumentDataInputSettings();
                inputParticle.Units = UnitTypes.Count;
                m_inputCumulativeParticleChannels[i] = inputParticle;
            }
            for (int i = 0; i < m_inputCumulativeNormalizedParticleChannels.Length; i++)
            {
                inputParticle = new InstrumentDataInputSettings();
                inputParticle.Units = UnitTypes.ParticlesPerCubicFoot;
                inputParticle.VirtualFlag = true;
                m_inputCumulativeNormalizedParticleChannels[i] = inputParticle;
            }
            for (int i = 0; i < m_inputDifferentialParticleChannels.Length; i++)
            {
                inputParticle = new InstrumentDataInputSettings();
                inputParticle.Units = UnitTypes.Count;
                inputParticle.VirtualFlag = true;
                m_inputDifferentialParticleChannels[i] = inputParticle;
            }
            for (int i = 0; i < m_inputIAQMassConcentrationChannels.Length; i++)
            {
                inputParticle = new InstrumentDataInputSettings();
                inputParticle.Units = UnitTypes.MicrogramsPerCubicMeter;
                inputParticle.VirtualFlag = true;
                m_inputIAQMassConcentrationChannels[i] = inputParticle;
            }
            for (int i = 0; i < m_inputSummationParticleChannels.Length; i++)
            {
                inputParticle = new InstrumentDataInputSettings();
                inputParticle.Units = UnitTypes.Count;
                inputParticle.VirtualFlag = true;
                m_inputSummationParticleChannels[i] = inputParticle;
            }
            for (int i = 0; i < m_inputAnalogChannels.Length; i++)
            {
                m_inputAnalogChannels[i] = new InstrumentDataInputSettings();
            }
            for (int i = 0; i < m_ParticleMass.Length; i++)
            {
                m_ParticleMass[i] = 0;
            }
        }

        /// <summary>
        /// Initializes a new instance of the DriverRtModbus class.
        /// </summary>
        /// <param name="cfgDriver">The driver config info.</param>
        public DriverRtModbus(ConfigDriver cfgDriver) : base(cfgDriver)
        {
            m_cfgContact = null;
            m_statusContact = new InstrumentContactStatus();
            m_qMessages = new DriverMsgQueue();
            m_msgBuilder = new LorledorStarModbusMsgBuilder();
            m_bUpdateClock = false;

            m_ConnectedViaRemoteCEMS = false;
            m_NumberOfBufferRecords = 0;
            m_RecordIndex = -1;
            m_BufferArrayList.Clear();

            m_LastRTRecordTimeStamp = null;
            m_CacheOldDataRecord = false;
            m_LastRecordCount = 0;
            m_BufferIsFull = false;
            m_LastRealTimeDataCheck = null;
            m_NumberOfBufferRecordsSaved = 0;
            m_BufferDownloadDelay = 0;
            m_ManifoldController = false;
        }

        #endregion

        #region public properties

        /// <summary>
        /// Links to config info for the instrument contact for real-time measurements.
        /// </summary>
        public ConfigInstrumentContact InstrumentContactConfig
        {
            get { return m_cfgContact; }
            // The status contact ID follows the assigned config, so status updates go to the right
            // contact.
            set { m_cfgContact = value; if (m_statusContact != null && m_cfgContact != null) m_statusContact.ContactID = m_cfgContact.ContactID; }
        }

        /// <summary>
        /// Links to the instrument contact status.
        /// </summary>
        public InstrumentContactStatus InstrumentContactStatus
        {
            get { return m_statusContact; }
        }

        /// <summary>
        /// Gets the instrument contact ID.
        /// </summary>
        public int InstrumentContactID
        {
            // -1 stands for no contact configured.
            get { if (m_cfgContact == null) return -1; return m_cfgContact.ContactID; }
        }

        #endregion

        #region public methods

        /// <summary>
        /// Handles a driver message.
        /// </summary>
        /// <param name="msg">The message.</param>
        /// <returns>True if the message was handled, false otherwise.</returns>
        public override bool HandleMessage(DriverMsg msg)
        {
            // Messages the base driver handles are not processed again here.
            bool bHandled = base.HandleMessage(msg);
            if (bHandled)
            {
                return true;
            }
            else if (msg is DriverMsgRtUpdateClock)
            {
                OnUpdateClock((DriverMsgRtUpdateClock)msg);
            }
            else if (msg is DriverMsgRtUpdateStatus)
            {
                OnUpdateStatus((DriverMsgRtUpdateStatus)msg);
            }
            else
            {
                return false;
            }
            return true;
        }

        /// <summary>
        /// Starts the driver.
        /// </summary>
        /// <returns>True if the driver was started, false otherwise.</returns>
        public override bool Start()
        {
            // Start fails without a queue, because every later step queues commands.
            if (m_qMessages == null)
            {
                return false;
            }
            if (!base.Start())
            {
                return false;
            }

            // Only a command that is already in flight survives the clear. Its response or timeout
            // will still arrive and pop the top entry, so it must remain there. Its handlers and
            // retries are removed so a late reply does no further work and is not resent.
            DriverMsg msgTop = m_qMessages.Top;
            m_qMessages.Clear();
            if (msgTop != null && msgTop.Tag != null && msgTop.Tag is DriverMsgTagRt)
            {
                DriverMsgTagRt tag = (DriverMsgTagRt)msgTop.Tag;
                if (tag.CommandWasSent)
                {
                    tag.ResponseHandler = null;
                    tag.TimeoutHandler = null;
                    tag.Retries = 0;
                    m_qMessages.Push(msgTop);
                }
            }

            if (m_msgBuilder != null)
            {
                if (m_cfgContact != null)
                {
                    m_msgBuilder.DeviceAddress = m_cfgContact.InstrumentAddress;
                }
                m_msgBuilder.DriverID = DriverID;
                // The map version is reset to 100 on every start. The register-layout branches
                // that test for 138 or above therefore take the older layout unless something
                // raises the version after this point.
                m_msgBuilder.ModbusMapVersion = 100;
            }

            m_bAreLocationNamesHalved = false;
            m_ConnectedViaRemoteCEMS = false;
            m_NumberOfBufferRecords = 0;
            m_RecordIndex = -1;
            m_BufferArrayList.Clear();

            m_LastRTRecordTimeStamp = null;
            m_CacheOldDataRecord = false;
            m_LastRecordCount = 0;
            m_BufferIsFull = false;
            m_LastRealTimeDataCheck = null;
            m_NumberOfBufferRecordsSaved = 0;
            m_PortableUsage = false;
            m_BufferDownloadDelay = 0;
            m_ManifoldController = false;
            // The last buffer timestamp is seeded with the current time rather than a default.
            // This way the first downloaded record does not match it and get skipped as a
            // duplicate by SaveBufferData.
            m_LastBufferRecordTimeStamp = DateTime.Now;
            // MinValue marks that no real-time record has been saved yet. SaveRealTimeData then
            // skips the interval calculation for the first record.
            m_LastRTDataRecordSaved = DateTime.MinValue;
            return true;
        }

        /// <summary>
        /// Stops the driver.
        /// </summary>
        public override void Stop()
        {
            // Stop may be called again, for example from timeout paths. Once the driver is
            // stopping or stopped, it returns without reporting status a second time.
            if (DriverState == DriverState.Stopping || DriverState == DriverState.Stopped)
            {
                return;
            }
            UpdateDriverState(DriverState.Stopping);

            DataSetServices.UpdateInstrumentContactStatuses(m_statusContact.ContactID, DataCollectionTypes.Continuous, DataCollectionState.Stopped, string.Empty);
            UpdateInstrumentAlarmStatus();
            ClearAlarmDelayHistory();

            if (m_cfgContact != null)
            {
                Log(false, false, Strings.LogRTDriverStoppingInstrument);
            }

            // The in-flight command is kept for the same reason as in Start: its reply will pop
            // the top entry. Its handlers are cleared so that a late reply triggers nothing.
            DriverMsg msgTop = m_qMessages.Top;
            m_qMessages.Clear();
            if (msgTop != null && msgTop.Tag != null && msgTop.Tag is DriverMsgTagRt)
            {
                DriverMsgTagRt tag = (DriverMsgTagRt)msgTop.Tag;
                if (tag.CommandWasSent)
                {
                    tag.ResponseHandler = null;
                    tag.TimeoutHandler = null;
                    tag.Retries = 0;
                    m_qMessages.Push(msgTop);
                }
            }
        }

        /// <summary>
        /// Sends messages to an instrument.
        /// </summary>
        /// <returns>True if there are any more messages to send, false otherwise.</returns>
        public override bool Service()
        {
            if (m_cfgContact == null || m_qMessages == null)
            {
                return false;
            }
            if (m_qMessages.Count <= 0)
            {
                UpdateDriverState(DriverState.Stopped);
                return false;
            }

            DriverMsg msg = m_qMessages.Top;
            DriverMsgTagRt tag = null;
            if (msg != null && msg.Tag != null && msg.Tag is DriverMsgTagRt)
            {
                tag = (DriverMsgTagRt)msg.Tag;
            }
            // A top entry without a DriverMsgTagRt cannot be timed or matched to a response. It is
            // discarded so it cannot stall the queue.
            if (msg == null || tag == null)
            {
                m_qMessages.Pop();
                return false;
            }

            if (tag.CommandWasSent)
            {
                // The effective timeout is never shorter than TIMEOUT_DEFAULT_MS, so doubling a
                // small per-command timeout on retry changes nothing until it passes 4000 ms. For
                // example, 1000 ms doubles to 2000 ms and then 4000 ms, and all three attempts
                // still wait 4000 ms. Only a fourth doubling to 8000 ms lengthens the wait.
                int iTimeout = (tag.TimeoutInMilliseconds > TIMEOUT_DEFAULT_MS) ? tag.TimeoutInMilliseconds : TIMEOUT_DEFAULT_MS;
                Ticks ticksTimeout = tag.SendTime.AddMilliseconds(iTimeout);
                // A sent command stays on top of the queue until a response or a timeout removes
                // it. Returning false here keeps the next command from going out while one is
                // still in flight.
                if (Ticks.Now.CompareTo(ticksTimeout) >= 0)
                {
                    OnTimeout(new DriverMsgTimeout(DriverID, null, (DriverMsgCommand)msg));
                }
                return false;
            }

            // A SendTime in the future means the command was queued with a delay, either by
            // UpdateDriverMsgTag or when the command ahead of it got its response. It is not sent
            // before then.
            if (tag.SendTime.CompareTo(Ticks.Now) > 0)
            {
                return false;
            }

            tag.CommandWasSent = SendMessage(msg);
            if (tag.CommandWasSent)
            {
                tag.SendTime = Ticks.Now;
            }
            // A command that failed to send stays on top with CommandWasSent false, so the next
            // Service call tries it again. Any other message type is dropped instead, so it cannot
            // block the queue.
            if (!tag.CommandWasSent && !(msg is DriverMsgCommand))
            {
                m_qMessages.Pop();
            }
            return tag.CommandWasSent;
        }

        #endregion

        #region protected methods

        /// <summary>
        /// Called when a clock update is received.
        /// </summary>
        /// <param name="msgUpdateClock">The message with update clock info.</param>
        protected void OnUpdateClock(DriverMsgRtUpdateClock msgUpdateClock)
        {
            if (DriverState == DriverState.Stopping || DriverState == DriverState.Stopped)
            {
                return;
            }
            m_bUpdateClock = true;
        }

        /// <summary>
        /// Called when a status update is received.
        /// </summary>
        /// <param name="msgUpdateStatus">The message with update status info.</param>
        protected virtual void OnUpdateStatus(DriverMsgRtUpdateStatus msgUpdateStatus)
        {
        }

        /// <summary>
        /// Called when a response is received.
        /// </summary>
        /// <param name="msgResponse">The message with response info.</param>
        protected override void OnResponse(DriverMsgResponse msgResponse)
        {
            if (msgResponse == null || m_qMessages == null)
            {
                return;
            }
            // A response always belongs to the command on top of the queue, which is the only one
            // ever sent at a time. It is popped before the handler runs so the handler's queued
            // commands follow the remaining ones.
            m_qMessages.Pop();

            DriverMsg msgCommand = msgResponse.CommandSent;
            DriverMsgTagRt tag;
            if (msgCommand != null && msgCommand.Tag != null && msgCommand.Tag is DriverMsgTagRt)
            {
                tag = (DriverMsgTagRt)msgCommand.Tag;
                if (tag.ResponseHandler != null)
                {
                    tag.ResponseHandler(this, new EventArgsDriverMsgResponse(msgResponse));
                }
            }

            // A per-command delay is measured from when the command ahead of it completes, not
            // from when it was queued. After the delay is converted into a SendTime it is zeroed
            // so it is applied only once.
            msgCommand = m_qMessages.Top;
            if (msgCommand != null && msgCommand.Tag != null && msgCommand.Tag is DriverMsgTagRt)
            {
                tag = (DriverMsgTagRt)msgCommand.Tag;
                if (tag.DelayInMilliseconds > 0)
                {
                    tag.SendTime = Ticks.Now.AddMilliseconds(tag.DelayInMilliseconds);
                    tag.DelayInMilliseconds = 0;
                }
            }
        }

        /// <summary>
        /// Called when a timeout occurs.
        /// </summary>
        /// <param name="msgTimeout">The message with timeout info.</param>
        protected override void OnTimeout(DriverMsgTimeout msgTimeout)
        {
            if (msgTimeout == null || m_qMessages == null)
            {
                return;
            }

            DriverMsg msg = m_qMessages.Top;
            DriverMsgTagRt tag = null;
            if (msg != null && msg.Tag != null && msg.Tag is DriverMsgTagRt)
            {
                tag = (DriverMsgTagRt)msg.Tag;
            }
            if (msg == null || tag == null)
            {
                m_qMessages.Pop();
                return;
            }

            // Each retry resends the same command with its nominal timeout doubled. For example,
            // 1000 ms with 2 retries gives nominal timeouts of 1000, 2000 and 4000 ms before the
            // command is given up.
            if (tag.Retries > 0)
            {
                tag.Retries--;
                tag.CommandWasSent = false;
                DiagnosticServices.Log(string.Format("Command '{0}' timeout, original timeout {1}ms, new timeout {2}ms", ((LorledorStarModbusMsgCommandID)tag.CommandID).ToString(),
                    tag.TimeoutInMilliseconds, tag.TimeoutInMilliseconds * TIMEOUT_MULTIPLE_ON_RETRY));
                tag.TimeoutInMilliseconds *= TIMEOUT_MULTIPLE_ON_RETRY;
            }
            else
            {
                // With no retries left, the command is dropped and the contact is reported as not
                // found. This happens only if the driver is still running; a timeout while
                // stopping reports the stopped state instead.
                m_qMessages.Pop();

                if (m_cfgContact != null && m_statusContact != null)
                {
                    // Lost communication is logged only on the transition into the error state.
                    // Repeated timeouts therefore do not flood the log.
                    if (!m_statusContact.DataCollectionErrorOccurred)
                    {
                        Log(true, true, Strings.LogRTDriverLostCommunications);
                    }

                    if (DriverState != DriverState.Stopping && DriverState != DriverState.Stopped)
                    {
                        DataSetServices.UpdateInstrumentContactStatuses(m_statusContact.ContactID, DataCollectionTypes.Continuous, DataCollectionState.Stopped, Strings.LogRTDriverInstrumentTimeout);
                        UpdateInstrumentAlarmStatus();
                        m_statusContact.DataCollectionErrorOccurred = true;
                        m_statusContact.MeasurementErrorOccurred = false;
                        m_statusContact.DriverMessage = string.Empty;
                        m_statusContact.ErrorMessages.Clear();
                        m_statusContact.ErrorMessages.Add(Strings.DriverStatusInstrumentNotFound);
                        UpdateDriverStatus();
                    }
                    else if (DriverState == DriverState.Stopping || DriverState == DriverState.Stopped)
                    {
                        m_statusContact.DataCollectionErrorOccurred = false;
                        m_statusContact.MeasurementErrorOccurred = false;
                        m_statusContact.DriverMessage = Strings.DriverStatusStopped;
                        m_statusContact.ErrorMessages.Clear();
                        UpdateDriverStatus();
                    }
                    Log(false, true, Strings.LogRTDriverInstrumentTimeout);
                }

                // The timeout handler runs last because it typically clears the queue and restarts
                // or stops the driver. Running it earlier would undo the pop and status updates
                // above.
                if (tag.TimeoutHandler != null)
                {
                    tag.TimeoutHandler(this, new EventArgsDriverMsgTimeout(msgTimeout));
                }
            }
        }

        /// <summary>
        /// Called when a connection failure occurs.
        /// </summary>
        /// <param name="msgConnFailure">The message with connection failure info.</param>
        protected override void OnConnectionFailure(DriverMsgConnFailure msgConnFailure)
        {
            DriverMsg msg = m_qMessages.Top;
            DriverMsgTagRt tag = null;
            if (msg != null && msg.Tag != null && msg.Tag is DriverMsgTagRt)
            {
                tag = (DriverMsgTagRt)msg.Tag;
            }
            if (msg == null || tag == null)
            {
                m_qMessages.Pop();
                return;
            }

            // After a connection failure the top command is treated as unsent, so it is not left
            // waiting for a reply that cannot arrive. The timeout handler is invoked directly,
            // with no retries, because resending over a failed connection is pointless.
            tag.CommandWasSent = false;
            if (tag != null && tag.TimeoutHandler != null)
            {
                DriverMsgCommand msgCommand = null;
                if (msg is DriverMsgCommand)
                {
                    msgCommand = (DriverMsgCommand)msg;
                }
                DriverMsgTimeout msgTimeout = new DriverMsgTimeout(msg.DriverID, null, msgCommand);
                tag.TimeoutHandler(this, new EventArgsDriverMsgTimeout(msgTimeout));
            }

            // The status is reported even when the handler above has already restarted or stopped
            // the driver. The connection error message is passed through as the only error.
            m_statusContact.DataCollectionErrorOccurred = true;
            m_statusContact.MeasurementErrorOccurred = false;
            m_statusContact.DriverMessage = string.Empty;
            m_statusContact.ErrorMessages.Clear();
            m_statusContact.ErrorMessages.Add(msgConnFailure.ErrorMessage);
            UpdateDriverStatus();

            DataSetServices.UpdateInstrumentContactStatuses(m_cfgContact.ContactID, DataCollectionTypes.Continuous, DataCollectionState.Stopped, msgConnFailure.ErrorMessage);
            UpdateInstrumentAlarmStatus();
        }

        /// <summary>
        /// Called when a connection is opened.
        /// </summary>
        /// <param name="msgConnOpened">THe message with connection open info.</param>
        protected override void OnConnectionOpened(DriverMsgConnOpened msgConnOpened)
        {
            m_statusContact.DataCollectionErrorOccurred = false;
            m_statusContact.MeasurementErrorOccurred = false;
            m_statusContact.DriverMessage = string.Empty;
            m_statusContact.ErrorMessages.Clear();
            UpdateDriverStatus();
        }

        /// <summary>
        /// Pushes a message on the message queue after setting up the message tag.
        /// </summary>
        /// <param name="msg">The message to push.</param>
        /// <param name="iCommandID">The command ID.</param>
        /// <param name="iDelay">The delay in milliseconds.</param>
        /// <param name="iRetries">The number of retries.</param>
        /// <param name="iTimeout">The timeout in milliseconds.</param>
        /// <param name="delResponseHandler">The response handler.</param>
        /// <param name="delTimeoutHandler">The timeout handler.</param>
        protected void QueueMessage(DriverMsg msg, int iCommandID, int iDelay, int iRetries, int iTimeout, ResponseHandler delResponseHandler, TimeoutHandler delTimeoutHandler)
        {
            QueueMessage(msg, iCommandID, iDelay, iRetries, iTimeout, delResponseHandler, delTimeoutHandler, null);
        }

        /// <summary>
        /// Pushes a message on the message queue after setting up the message tag.
        /// </summary>
        /// <param name="msg">The message to push.</param>
        /// <param name="iCommandID">The command ID.</param>
        /// <param name="iDelay">The delay in milliseconds.</param>
        /// <param name="iRetries">The number of retries.</param>
        /// <param name="iTimeout">The timeout in milliseconds.</param>
        /// <param name="delResponseHandler">The response handler.</param>
        /// <param name="delTimeoutHandler">The timeout handler.</param>
        /// <param name="objData">Misc data.</param>
        protected void QueueMessage(DriverMsg msg, int iCommandID, int iDelay, int iRetries, int iTimeout, ResponseHandler delResponseHandler, TimeoutHandler delTimeoutHandler, object objData)
        {
            if (m_qMessages == null || msg == null)
            {
                return;
            }

            UpdateDriverMsgTag(msg, iCommandID, iDelay, iRetries, iTimeout, delResponseHandler, delTimeoutHandler, objData);
            // UpdateDriverMsgTag always sets a tag here, so a missing tag means the message was
            // not prepared and must not be queued.
            if (msg.Tag == null)
            {
                return;
            }

            m_qMessages.Push(msg);
        }

        /// <summary>
        /// Pushes a message on the top of the message queue after setting up the message tag.
        /// </summary>
        /// <param name="msg">The message to push.</param>
        /// <param name="iCommandID">The command ID.</param>
        /// <param name="iDelay">The delay in milliseconds.</param>
        /// <param name="iRetries">The number of retries.</param>
        /// <param name="iTimeout">The timeout in milliseconds.</param>
        /// <param name="delResponseHandler">The response handler.</param>
        /// <param name="delTimeoutHandler">The timeout handler.</param>
        protected void QueueMessageToFront(DriverMsg msg, int iCommandID, int iDelay, int iRetries, int iTimeout, ResponseHandler delResponseHandler, TimeoutHandler delTimeoutHandler)
        {
            if (m_qMessages == null || msg == null)
            {
                return;
            }

            UpdateDriverMsgTag(msg, iCommandID, iDelay, iRetries, iTimeout, delResponseHandler, delTimeoutHandler, null);
            if (msg.Tag == null)
            {
                return;
            }

            // If the top command is already in flight, the new message goes second. This keeps the
            // pending reply matched to the command that was actually sent.
            int iPosition = 0;
            DriverMsg msgTop = m_qMessages.Top;
            if (msgTop != null && msgTop.Tag != null && msgTop.Tag is DriverMsgTagRt)
            {
                if (((DriverMsgTagRt)msgTop.Tag).CommandWasSent)
                {
                    iPosition = 1;
                }
            }
            m_qMessages.Insert(msg, iPosition);
        }

        /// <summary>
        /// Updates a message tag.
        /// </summary>
        /// <param name="msg">The message with the tag to update.</param>
        /// <param name="iCommandID">The command ID.</param>
        /// <param name="iDelay">The delay in milliseconds.</param>
        /// <param name="iRetries">The number of retries.</param>
        /// <param name="iTimeout">The timeout in milliseconds.</param>
        /// <param name="delResponseHandler">The response handler.</param>
        /// <param name="delTimeoutHandler">The timeout handler.</param>
        /// <param name="objData">Misc data.</param>
        private void UpdateDriverMsgTag(DriverMsg msg,
            int iCommandID, int iDelay, int iRetries, int iTimeout, ResponseHandler delResponseHandler, TimeoutHandler delTimeoutHandler, object objData)
        {
            if (m_qMessages == null || msg == null)
            {
                return;
            }

            DriverMsgTagRt tag;
            Ticks ticks = Ticks.Now;
            // When the queue is empty, this message will be on top at once. Its delay is folded
            // into SendTime immediately and then cleared. Otherwise the delay is stored and
            // applied in OnResponse when the message reaches the top.
            if (m_qMessages.Count <= 0)
            {
                if (iDelay > 0)
                {
                    ticks = ticks.AddMilliseconds(iDelay);
                }
                iDelay = 0;
            }
            tag = new DriverMsgTagRt(iCommandID, ticks, iDelay, iRetries, iTimeout, delResponseHandler, delTimeoutHandler, objData);
            msg.Tag = tag;
        }

        /// <summary>
        /// Handles a response to the initiate communications command (LORLEDOR).
        /// </summary>
        /// <param name="sender">The sender of this event.</param>
        /// <param name="e">A EventArgsDriverMsgResponse associated with the event.</param>
        /// <returns>True if the response was handled, false otherwise.</returns>
        protected bool ResponseInitBase(object sender, EventArgsDriverMsgResponse e)
        {
            if (e == null)
            {
                return false;
            }
            if (e.Message == null)
            {
                return false;
            }
            if (e.Message.CommandSent == null)
            {
                return false;
            }
            if (((DriverMsg)e.Message.CommandSent).Tag == null)
            {
                return false;
            }
            try
            {
                DriverMsgTagRt tag = (DriverMsgTagRt)((DriverMsg)e.Message.CommandSent).Tag;
                short[] arrDataRegs;
                if (e.Message is DriverMsgResponseModbusReadRegs)
                {
                    arrDataRegs = ((DriverMsgResponseModbusReadRegs)e.Message).ReadRegisters;
                }
                else
                {
                    arrDataRegs = null;
                }
                string strValue;
                int iStart, iEnd, iChannel;
                switch ((LorledorStarModbusMsgCommandID)tag.CommandID)
                {
                    case LorledorStarModbusMsgCommandID.SetModeRemote:
                        if (m_statusContact != null)
                        {
                            m_statusContact.DataCollectionErrorOccurred = false;
                            m_statusContact.MeasurementErrorOccurred = false;
                            m_statusContact.DriverMessage = Strings.DriverStatusInitializing;
                            m_statusContact.ErrorMessages.Clear();
                            UpdateDriverStatus();
                            Log(false, false, Strings.LogDriverRTInitializingInstrument);
                        }
                        break;
                    case LorledorStarModbusMsgCommandID.SetClockHigh:
                        // The command after SetClockHigh inherits this command's user tag. This
                        // carries data forward to the next step of the clock sequence.
                        DriverMsg msgGetSerNoAndLocInfo = m_qMessages.Top;
                        if (msgGetSerNoAndLocInfo != null)
                        {
                            ((DriverMsgTagRt)msgGetSerNoAndLocInfo.Tag).Tag = tag.Tag;
                        }
                        break;
                    case LorledorStarModbusMsgCommandID.SaveClock:
                        Log(false, false, Strings.LogDriverRTInstrumentClockUpdated);
                        // Cleared only once the clock save is acknowledged. A failed save leaves
                        // the flag set so the update is tried again.
                        m_bUpdateClock = false;
                        break;
                    case LorledorStarModbusMsgCommandID.GetLocationNameCount:
                        // When the instrument reports no location names, the GetLocationName
                        // commands queued next are removed. Removal stops at the first command of
                        // any other type, so it only touches the contiguous run at the front.
                        m_bHasLocNames = (arrDataRegs[0] > 0);
                        if (!m_bHasLocNames)
                        {
                            DriverMsg msg = m_qMessages.Top;
                            while (msg != null)
                            {
                                if (((DriverMsgTagRt)msg.Tag).CommandID != (int)LorledorStarModbusMsgCommandID.GetLocationName)
                                {
                                    break;
                                }
                                m_qMessages.Pop();
                                msg = m_qMessages.Top;
                            }
                        }
                        break;
                    case LorledorStarModbusMsgCommandID.GetDataEnables:
                        m_inputSampleTime.LocationID = m_cfgContact.LocationID;
                        m_inputSampleVolume.LocationID = m_cfgContact.LocationID;

                        iChannel = 0;
                        // PLC register numbers are converted to zero-based indexes into the read
                        // block. 30009 to 30039 in steps of 2 gives (30039 − 30009) / 2 + 1 = 16
                        // pairs, which matches the 16-element channel arrays.
                        iStart = ModbusConvert.PlcAddressToZeroBasedAddress(30009);
                        iEnd = ModbusConvert.PlcAddressToZeroBasedAddress(30039);

                        for (int i = iStart; i <= iEnd; i += 2)
                        {
                            bool bValue;
                            // From map version 138 the enable flag is bit 0 of the second register
                            // in each pair. Older maps treat any nonzero first register as
                            // enabled.
                            if (m_msgBuilder.ModbusMapVersion >= 138)
                            {
                                bValue = ((arrDataRegs[i + 1] & 1) == 1);
                            }
                            else
                            {
                                bValue = (arrDataRegs[i + 0] != 0);
                            }

                            // One enable flag drives all five derived particle arrays for the same
                            // channel. This keeps them switched on and off together, as
                            // InitDataStatuses expects.
                            InstrumentDataInputSettings inputCPart = m_inputCumulativeParticleChannels[iChannel];
                            inputCPart.Enabled = bValue;
                            inputCPart.LocationID = m_cfgContact.LocationID;
                            InstrumentDataInputSettings inputCNPart = m_inputCumulativeNormalizedParticleChannels[iChannel];
                            inputCNPart.Enabled = bValue;
                            inputCNPart.LocationID = m_cfgContact.LocationID;
                            InstrumentDataInputSettings inputDPart = m_inputDifferentialParticleChannels[iChannel];
                            inputDPart.Enabled = bValue;
                            inputDPart.LocationID = m_cfgContact.LocationID;
                            InstrumentDataInputSettings inputIPart = m_inputIAQMassConcentrationChannels[iChannel];
                            inputIPart.Enabled = bValue;
                            inputIPart.LocationID = m_cfgContact.LocationID;
                            InstrumentDataInputSettings inputSPart = m_inputSummationParticleChannels[iChannel];
                            inputSPart.Enabled = bValue;
                            inputSPart.LocationID = m_cfgContact.LocationID;
                            iChannel++;
                        }

                        iChannel = 0;
                        // The analog channels occupy a second block of 16 register pairs, 30041 to
                        // 30071, mapped to m_inputAnalogChannels in order.
                        iStart = ModbusConvert.PlcAddressToZeroBasedAddress(30041);
                        iEnd = ModbusConvert.PlcAddressToZeroBasedAddress(30071);

                        for (int i = iStart; i <= iEnd; i += 2)
                        {
                            bool bValue;
                            if (m_msgBuilder.ModbusMapVersion >= 138)
                            {
                                bValue = ((arrDataRegs[i + 1] & 1) == 1);
                            }
                            else
                            {
                                bValue = (arrDataRegs[i + 0] != 0);
                            }
                            InstrumentDataInputSettings inputAn = m_inputAnalogChannels[iChannel];
                            inputAn.Enabled = bValue;
                            inputAn.LocationID = m_cfgContact.LocationID;
                            iChannel++;
                        }
                        break;
                    case LorledorStarModbusMsgCommandID.GetDataUnits:
                        iStart = ModbusConvert.PlcAddressToZeroBasedAddress(30003);
                        // The sample-time unit string is packed into two registers at offset 2 of
                        // the units block (42003, or 33003 on older maps).
                        strValue = ExpressConvert.ShortsToStr(arrDataRegs, iStart, iStart + 1);
                        m_inputSampleTime.Units = new Units(strValue);
                        // An unrecognized or empty unit falls back to seconds, so sample time
                        // always has a usable unit.
                        if (m_inputSampleTime.Units.Equals(UnitTypes.None))
                        {
                            m_inputSampleTime.Units = UnitTypes.Seconds;
                        }

                        iChannel = 0;
                        // In this response the same index range holds the analog unit strings, two
                        // registers per channel. They are indexed in the same order as the analog
                        // enables read by GetDataEnables.
                        iStart = ModbusConvert.PlcAddressToZeroBasedAddress(30041);
                        iEnd = ModbusConvert.PlcAddressToZeroBasedAddress(30071);

                        for (int i = iStart; i <= iEnd; i += 2)
                        {
                            strValue = ExpressConvert.ShortsToStr(arrDataRegs, i, i + 1);
                            m_inputAnalogChannels[iChannel].Units = new Units(strValue);
                            iChannel++;
                        }
                        // Statuses are initialized only after units are known, because
                        // CopySettingsTo carries the units into the writer.
                        InitDataStatuses();
                        break;
                    case LorledorStarModbusMsgCommandID.GetLocationNumber:
                        // The instrument's own location number overrides the configured one when
                        // it is in range. The location from before the change is kept so the log
                        // can show old and new values.
                        int iLocationNumberOnPortable = arrDataRegs[0];
                        int iLocationNumberInDatabase = m_cfgContact.LocationID;
                        if (UpdateInstrumentContactLocation(iLocationNumberOnPortable))
                        {
                            Log(true, false, string.Format(Strings.DriverRTInvalidLocation, iLocationNumberInDatabase, m_cfgContact.LocationID));
                        }
                        break;
                    default:
                        break;
                }
            }
            catch (Exception ex)
            {
                DiagnosticServices.Log(ex);
            }
            return true;
        }

        /// <summary>
        /// Handles a response to the stop command (LORLEDOR).
        /// </summary>
        /// <param name="sender">The sender of this event.</param>
        /// <param name="e">A EventArgsDriverMsgResponse associated with the event.</param>
        protected virtual void OnResponseStopping(object sender, EventArgsDriverMsgResponse e)
        {
            if (e == null)
            {
                return;
            }
            if (e.Message == null)
            {
                return;
            }
            if (e.Message.CommandSent == null)
            {
                return;
            }
            if (((DriverMsg)e.Message.CommandSent).Tag == null)
            {
                return;
            }
            try
            {
                int iCommandID = ((DriverMsgTagRt)((DriverMsg)e.Message.CommandSent).Tag).CommandID;
                if (iCommandID == (int)LorledorStarModbusMsgCommandID.SetModeLocal)
                {
                    if (m_statusContact != null)
                    {
                        m_statusContact.DataCollectionErrorOccurred = false;
                        m_statusContact.MeasurementErrorOccurred = false;
                        m_statusContact.DriverMessage = Strings.DriverStatusStopped;
                        m_statusContact.ErrorMessages.Clear();
                        UpdateDriverStatus();
                    }
                    Log(true, false, Strings.LogDriverRTInstrumentStopped);
                }
            }
            catch (Exception ex)
            {
                DiagnosticServices.Log(ex);
            }
        }

        /// <summary>
        /// Handles a response to the get data command (LORLEDOR).
        /// </summary>
        /// <param name="sender">The sender of this event.</param>
        /// <param name="e">A EventArgsDriverMsgResponse associated with the event.</param>
        protected virtual void OnResponseData(object sender, EventArgsDriverMsgResponse e)
        {
            if (e == null)
            {
                return;
            }
            if (e.Message == null)
            {
                return;
            }
            if (m_cfgContact == null || m_statusContact == null)
            {
                return;
            }
            try
            {
                short[] arrDataRegs = ((DriverMsgResponseModbusReadRegs)e.Message).ReadRegisters;
                SaveRealTimeData(arrDataRegs);
            }
            catch (Exception ex)
            {
                DiagnosticServices.Log(ex);
            }
        }

        /// <summary>
        /// Saves real-time data.
        /// </summary>
        /// <param name="arrDataRegs">The data record.</param>
        protected void SaveRealTimeData(short[] arrDataRegs)
        {
            if (m_cfgContact == null || m_statusContact == null)
            {
                return;
            }

            try
            {
                StringSet setMissingFields;

                ConfigInstrument cfgInstrument = InstrumentServices.Items.GetItemById(m_statusContact.InstrumentID);
                if (cfgInstrument == null)
                {
                    return;
                }
                cfgInstrument.LastDownload = DateTime.Now;
                InstrumentServices.Update(cfgInstrument.InstrumentID);

                DataSetWriter writer = new DataSetWriter();
                writer.DataCollectionType = DataCollectionTypes.Continuous;
                writer.InstrumentContactID = m_statusContact.ContactID;
                writer.InstrumentID = m_statusContact.InstrumentID;
                writer.LocationID = m_cfgContact.LocationID;

                // time stamp of the current record read from instrument
                bool stopDownload = false;
                DateTime timeStamp = DateTime.MinValue;
                TimeSpan tsRTCurrentDataRecord = TimeSpan.Zero;
                // SaveData returns true only when it wrote something. Only then does the record
                // become the reference for the next interval check.
                if (SaveData(arrDataRegs, false, ref writer, ref stopDownload, ref timeStamp))
                {
                    if (m_LastRTDataRecordSaved > DateTime.MinValue)
                        tsRTCurrentDataRecord = timeStamp - m_LastRTDataRecordSaved;
                    m_LastRTDataRecordSaved = timeStamp;
                }
                else
                {
                    // A record that was not saved and is no older than the last start time is a
                    // repeat. Returning early leaves the status and log untouched, so a stale
                    // reading is not reported as new data.
                    if (m_LastUTCStartTimeStamp != null)
                    {
                        // Don't return data if the record read from instrument is not newer than the last data time stamp; without this, may composite data incorrectly
                        if (m_LastUTCStartTimeStamp >= timeStamp.ToUniversalTime())
                            return;
                    }
                }

                // The error list is rebuilt from scratch on every record. Collection errors are
                // added first, then measurement errors.
                setMissingFields = writer.DataSetsLastWrittenTo.GetDataCollectionErrorMessages();
                m_statusContact.ErrorMessages.Clear();
                m_statusContact.DataCollectionErrorOccurred = (setMissingFields.Count > 0);
                m_statusContact.ErrorMessages.AddRange(setMissingFields);

                setMissingFields = writer.DataSetsLastWrittenTo.GetMeasurementErrorMessages();
                m_statusContact.MeasurementErrorOccurred = (setMissingFields.Count > 0);
                m_statusContact.ErrorMessages.AddRange(setMissingFields);

                UpdateDriverStatus();
                UpdateInstrumentAlarmStatus(writer.DataSetsLastWrittenTo);
                string strRecordTimeStamp = timeStamp.ToString("d") + timeStamp.ToString(" HH:mm:ss");
                string strMsg = string.Format(Strings.LogDriverRTRecordedData, strRecordTimeStamp);
                // The longest interval allowed between two saved records is 1 s when recording
                // 1-second data, and otherwise sample time plus hold time. For example, 60 s
                // sampling with 0 s hold flags any gap longer than 60 s as FAILED.
                double dMaxSampleTime = Eval.IIf(m_OneSecondDataRecording, 1, m_SampleTime + m_HoldTime);
                // A zero interval means no previous saved record to compare with. In that case the
                // record is logged with its error messages instead of an interval.
                if (RealTimeServices.CheckSampleTimeInterval && tsRTCurrentDataRecord != TimeSpan.Zero)
                {
                    strMsg += string.Format(" interval = {0} sec", tsRTCurrentDataRecord.TotalSeconds);
                    if (tsRTCurrentDataRecord.TotalSeconds > dMaxSampleTime)
                    {
                        strMsg += " FAILED";
                        Log(false, true, strMsg);
                    }
                    else
                    {
                        Log(false, false, strMsg);
                    }
                }
                else
                {
                    if (m_statusContact.ErrorMessages.Count <= 0)
                    {
                        Log(false, false, strMsg);
                    }
                    else
                    {
                        strMsg += " (" + m_statusContact.ErrorMessages.ToString("; ") + ")";
                        Log(false, true, strMsg);
                    }
                }
            }
            catch (Exception ex)
            {
                DiagnosticServices.Log(ex);
            }
        }

        /// <summary>
        /// Saves data into the database.
        /// </summary>
        /// <param name="arrDataRegs">The record to save.</param>
        /// <param name="isBuffered">Indicates whether the data is from the data buffer.</param>
        /// <param name="writer">Stores the reported data fields read from an instrument.</param>
        /// <param name="stopBufferDownload">Indicates whether a buffer download should stop.</param>
        /// <param name="timeStamp">The timestamp of the record to save.</param>
        /// <returns>True if any data was saved, false otherwise.</returns>
        protected abstract bool SaveData(short[] arrDataRegs, bool isBuffered, ref DataSetWriter writer, ref bool stopBufferDownload, ref DateTime timeStamp);

        /// <summary>
        /// Initializes the data statuses.
        /// </summary>
        protected virtual void InitDataStatuses()
        {
            // All statuses share one timestamp so the whole set is recorded as enabled at the same
            // moment.
            DataSetWriter writer;
            DateTime ts = DateTime.Now;

            writer = new DataSetWriter();
            writer.InstrumentContactID = m_statusContact.ContactID;
            writer.InstrumentID = m_statusContact.InstrumentID;
            writer.DataCollectionType = DataCollectionTypes.Continuous;
            writer.LocationID = m_cfgContact.LocationID;
            writer.InstrumentChannel = 0;

            m_inputSampleTime.CopySettingsTo(writer);
            writer.WriteStatus(DataCollectionState.Sampling, ts);

            m_inputSampleVolume.CopySettingsTo(writer);
            writer.WriteStatus(DataCollectionState.Sampling, ts);

            // The five particle arrays are written together only for enabled channels, matching
            // how GetDataEnables sets them as a group.
            for (int i = 0; i < m_inputCumulativeParticleChannels.Length; i++)
            {
                if (m_inputCumulativeParticleChannels[i].Enabled)
                {
                    m_inputCumulativeParticleChannels[i].CopySettingsTo(writer);
                    writer.WriteStatus(DataCollectionState.Sampling, ts);

                    m_inputCumulativeNormalizedParticleChannels[i].CopySettingsTo(writer);
                    writer.WriteStatus(DataCollectionState.Sampling, ts);

                    m_inputDifferentialParticleChannels[i].CopySettingsTo(writer);
                    writer.WriteStatus(DataCollectionState.Sampling, ts);

                    m_inputIAQMassConcentrationChannels[i].CopySettingsTo(writer);
                    writer.WriteStatus(DataCollectionState.Sampling, ts);

                    m_inputSummationParticleChannels[i].CopySettingsTo(writer);
                    writer.WriteStatus(DataCollectionState.Sampling, ts);
                }
            }
            for (int i = 0; i < m_inputAnalogChannels.Length; i++)
            {
                if (m_inputAnalogChannels[i].Enabled)
                {
                    m_inputAnalogChannels[i].CopySettingsTo(writer);
                    writer.WriteStatus(DataCollectionState.Sampling, ts);
                }
            }

            // Any status for this contact that was not just written is reset. Channels that were
            // disabled since the last initialization therefore stop showing as enabled.
            DataSetServices.ResetInstrumentContactStatusesNotIn(m_cfgContact.ContactID, writer.DataSetsLastWrittenTo);
            UpdateInstrumentAlarmStatus();
        }

        /// <summary>
        /// Gets the position location ID.
        /// </summary>
        /// <param name="iPosition">The position of the probe/camera.</param>
        /// <returns>The location ID for a given position.</returns>
        protected virtual int GetPositionLocationID(int iPosition)
        {
            return iPosition;
        }

        /// <summary>
        /// Updates the instrument contact's location ID.
        /// </summary>
        /// <param name="newLocationNumber">The new number to change the instrument contact's location ID to.</param>
        /// <returns>True if the instrument contact's location ID was updated, false otherwise.</returns>
        protected bool UpdateInstrumentContactLocation(int newLocationNumber)
        {
            bool bLocationIDIsUpdated = false;
            // Only location numbers from 1 to 999 that differ from the current one are applied. An
            // equal or out-of-range number leaves everything unchanged and returns false.
            if (newLocationNumber != m_cfgContact.LocationID && newLocationNumber >= 1 && newLocationNumber <= 999)
            {
                m_cfgContact.LocationID = newLocationNumber;
                bLocationIDIsUpdated = true;
                // The matching entry in the shared contact list is updated as well, found by
                // contact ID, connection type and address. This keeps it in step with this
                // driver's copy.
                foreach (ConfigInstrumentContact cfgInst in InstrumentContactServices.InstrumentContacts)
                {
                    if (cfgInst.ContactID == m_cfgContact.ContactID &&
                        cfgInst.ConnectionType == m_cfgContact.ConnectionType &&
                        cfgInst.InstrumentAddress == m_cfgContact.InstrumentAddress)
                    {
                        cfgInst.LocationID = newLocationNumber;
                        break;
                    }
                }
                if (m_inputSampleTime != null)
                {
                    m_inputSampleTime.LocationID = newLocationNumber;
                }
                if (m_inputSampleVolume != null)
                {
                    m_inputSampleVolume.LocationID = newLocationNumber;
                }
                // Only enabled channels are moved to the new location. Disabled channels keep
                // their old location ID until GetDataEnables runs again.
                for (int i = 0; i < m_inputCumulativeParticleChannels.Length; i++)
                {
                    if (m_inputCumulativeParticleChannels[i].Enabled)
                    {
                        m_inputCumulativeParticleChannels[i].LocationID = newLocationNumber;
                    }
                }
                for (int i = 0; i < m_inputCumulativeNormalizedParticleChannels.Length; i++)
                {
                    if (m_inputCumulativeNormalizedParticleChannels[i].Enabled)
                    {
                        m_inputCumulativeNormalizedParticleChannels[i].LocationID = newLocationNumber;
                    }
                }
                for (int i = 0; i < m_inputDifferentialParticleChannels.Length; i++)
                {
                    if (m_inputDifferentialParticleChannels[i].Enabled)
                    {
                        m_inputDifferentialParticleChannels[i].LocationID = newLocationNumber;
                    }
                }
                for (int i = 0; i < m_inputIAQMassConcentrationChannels.Length; i++)
                {
                    if (m_inputIAQMassConcentrationChannels[i].Enabled)
                    {
                        m_inputIAQMassConcentrationChannels[i].LocationID = newLocationNumber;
                    }
                }
                for (int i = 0; i < m_inputSummationParticleChannels.Length; i++)
                {
                    if (m_inputSummationParticleChannels[i].Enabled)
                    {
                        m_inputSummationParticleChannels[i].LocationID = newLocationNumber;
                    }
                }
                for (int i = 0; i < m_inputAnalogChannels.Length; i++)
                {
                    if (m_inputAnalogChannels[i].Enabled)
                    {
                        m_inputAnalogChannels[i].LocationID = newLocationNumber;
                    }
                }
                // Statuses are rewritten under the new location before the database is updated, so
                // the old location's statuses get reset.
                InitDataStatuses();
                RealTimeServices.UpdateDatabase();
            }
            return bLocationIDIsUpdated;
        }

        /// <summary>
        /// Restarts the driver from a timeout.
        /// </summary>
        /// <param name="sender">The sender of this event.</param>
        /// <param name="e">A EventArgsDriverMsgTimeout associated with the event.</param>
        protected void OnTimeoutRestart(object sender, EventArgsDriverMsgTimeout e)
        {
            if (m_qMessages == null)
            {
                return;
            }

            // The queue is cleared before Start so that Start keeps no in-flight command from the
            // failed sequence. Whatever Start leaves on top is then held back for one minute
            // before the instrument is contacted again.
            m_qMessages.Clear();
            Start();
            DriverMsg msg = m_qMessages.Top;
            if (msg != null && msg.Tag != null)
            {
                ((DriverMsgTagRt)msg.Tag).SendTime = Ticks.Now.AddMinutes(1);
            }
            // The state is set after Start so the restarted driver reports that it is
            // initializing.
            UpdateDriverState(DriverState.Starting);
        }

        /// <summary>
        /// Stops the driver from a timeout.
        /// </summary>
        /// <param name="sender">The sender of this event.</param>
        /// <param name="e">A EventArgsDriverMsgTimeout associated with the event.</param>
        protected void OnTimeoutStop(object sender, EventArgsDriverMsgTimeout e)
        {
            if (m_qMessages != null)
            {
                m_qMessages.Clear();
            }
            // The driver is marked stopped directly, without going through Stop, because the
            // instrument no longer responds and no stop command can be exchanged.
            UpdateDriverState(DriverState.Stopped);
        }

        /// <summary>
        /// Handles a response to a buffer download.
        /// </summary>
        /// <param name="sender">The sender of this event.</param>
        /// <param name="e">An EventArgsDriverMsgResponse assocaited with the event.</param>
        protected void OnResponseBufferDownload(object sender, EventArgsDriverMsgResponse e)
        {
            if (e == null)
            {
                return;
            }
            if (e.Message == null)
            {
                return;
            }
            if (e.Message.CommandSent == null)
            {
                return;
            }
            if (((DriverMsg)e.Message.CommandSent).Tag == null)
            {
                return;
            }
            try
            {
                DriverMsgTagRt tag = (DriverMsgTagRt)((DriverMsg)e.Message.CommandSent).Tag;
                short[] arrDataRegs;
                if (e.Message is DriverMsgResponseModbusReadRegs)
                {
                    arrDataRegs = ((DriverMsgResponseModbusReadRegs)e.Message).ReadRegisters;
                }
                else
                {
                    arrDataRegs = null;
                }

                string log = string.Empty;
                int iStart;
                switch ((LorledorStarModbusMsgCommandID)tag.CommandID)
                {
                    case LorledorStarModbusMsgCommandID.GetData:
                        // Special Case for handling power failure (or cycling) during the BUFFER DOWNLOAD
                        // If, while downloading the data buffer, the USB is connected and cycled repeatedly 
                        // due to a bad cable connection, or power outlet, this can cause 
                        // an unstable situation where the buffer will be downloaded continuously. To handle this,
                        // we compare the timestamp of the latest record (below) with the timestamp of 
                        // the previously read latest record and only save it if it is newer.

                        iStart = ModbusConvert.PlcAddressToZeroBasedAddress(30001);
                        // The record timestamp is a 32-bit value split across the two registers at
                        // 30001 and 30002.
                        DateTime timeStamp = ExpressConvert.IntToDateTime(ExpressConvert.ShortsToInt(arrDataRegs[iStart], arrDataRegs[iStart + 1]));  // 30001

                        // An index of -1 means no download is in progress. The first live read
                        // only records the baseline timestamp that later reads are compared
                        // against.
                        if (m_RecordIndex == -1)
                        {
                            if (m_LastRTRecordTimeStamp == null)
                            {
                                m_LastRTRecordTimeStamp = timeStamp;
                                if (RealTimeServices.BufferDownloadLogging)
                                {
                                    log = m_LastRTRecordTimeStamp.Value.ToString("d") + m_LastRTRecordTimeStamp.Value.ToString(" HH:mm:ss");
                                    Log(false, false, string.Format("BufferDL #2: read the most recent record, time stamp {0}", log));
                                }
                            }
                        }
                        else
                        {
                            // The time of this live check is what CheckForNewData measures against
                            // to decide when the next live read is due during the download.
                            m_LastRealTimeDataCheck = DateTime.Now;
                            // This requires the baseline taken when the index was -1. During a
                            // download it always has a value.
                            var ts = timeStamp - m_LastRTRecordTimeStamp.Value;
                            if (RealTimeServices.BufferDownloadLogging)
                            {
                                log = timeStamp.ToString("d") + timeStamp.ToString(" HH:mm:ss");
                                Log(false, false, string.Format("BufferDL #6: read the latest record while downloading the buffer, time stamp {0}, diff {1}", log, ts.TotalSeconds));
                            }
                            // A newer live record arrived during the download and is saved at
                            // once. If the timestamp is unchanged, the download simply continues
                            // with the next buffered record.
                            if (ts.TotalSeconds > 0)
                            {
                                if (RealTimeServices.BufferDownloadLogging)
                                {
                                    log = timeStamp.ToString("d") + timeStamp.ToString(" HH:mm:ss");
                                    Log(false, false, string.Format("BufferDL #7: save a new data record, time stamp {0}", log));
                                }
                                SaveRealTimeData(arrDataRegs);
                                // In a full buffer each new live record pushes out the oldest
                                // stored record. The current oldest record is therefore cached
                                // before it is lost.
                                if (m_BufferIsFull)
                                {
                                    // Special handling for the full buffer case
                                    // because we are cacheing the oldest record in the data buffer first
                                    // we need to adjust m_NumberOfBufferRecords to the actual state
                                    if (m_RecordIndex >= 0)
                                    {
                                        if (RealTimeServices.BufferDownloadLogging)
                                            Log(false, false, string.Format("BufferDL #9: adjust number of records to {0} and index to {1}", m_NumberOfBufferRecords, m_RecordIndex));
                                        CacheOldestRecord();
                                    }
                                    else
                                    {
                                        DownloadTheNextRecordFromBuffer();
                                    }
                                }
                                else
                                {
                                    // When the buffer is not full, the record count is read again.
                                    // Whether it grew decides how the new record affected the
                                    // buffer.
                                    LorledorStarModbusMsgCommandID cmdNumRecordsInDataBuffer = LorledorStarModbusMsgCommandID.GetRecordCount;
                                    QueueMessage(m_msgBuilder.BuildMessage(cmdNumRecordsInDataBuffer), (int)cmdNumRecordsInDataBuffer, 0, 2, 1000, m_delResponseBufferDownload, m_delTimeoutRestart);
                                }
                            }
                            else
                            {
                                DownloadTheNextRecordFromBuffer();  
                            }
                            m_LastRTRecordTimeStamp = timeStamp;
                        }
                        break;
                    case LorledorStarModbusMsgCommandID.GetRecordCount:
                        iStart = ModbusConvert.PlcAddressToZeroBasedAddress(40024);
                        short numRecordsInDataBuffer = arrDataRegs[0];   // 40025                        
                        if (RealTimeServices.BufferDownloadLogging)
                            Log(false, false, string.Format("BufferDL #8: read record count {0}, last record count is {1}", numRecordsInDataBuffer, m_LastRecordCount));
                        // A count that grew means the new record was appended without loss, so
                        // downloading continues. A count that did not grow means the buffer is
                        // full and a record was overwritten, so the oldest record at index 0 is
                        // cached first.
                        if (numRecordsInDataBuffer > m_LastRecordCount)
                        {
                            m_BufferIsFull = false;
                            DownloadTheNextRecordFromBuffer();
                        }
                        else
                        {
                            m_BufferIsFull = true;
                            if (RealTimeServices.BufferDownloadLogging)
                                Log(false, false, string.Format("BufferDL #9: adjust number of records to {0} and index to {1}", m_NumberOfBufferRecords, m_RecordIndex));
                            CacheOldestRecord();
                        }
                        // The count is stored after the comparison so the next read is compared
                        // against this one.
                        m_LastRecordCount = numRecordsInDataBuffer;
                        break;
                    default:
                        // Any other command routed here is unexpected, and the driver restarts to
                        // recover a consistent state.
                        Start();
                        break;
                }
            }
            catch (Exception ex)
            {
                DiagnosticServices.Log(ex);
            }
        }

        /// <summary>
        /// Handles a response to a data buffer command.
        /// </summary>
        /// <param name="sender">The sender of this event.</param>
        /// <param name="e">A EventArgsDriverMsgResponse associated with the event.</param>
        protected void OnResponseDataBuffer(object sender, EventArgsDriverMsgResponse e)
        {
            if (e == null)
            {
                return;
            }
            if (e.Message == null)
            {
                return;
            }
            if (m_cfgContact == null || m_statusContact == null)
            {
                return;
            }

            try
            {
                short[] arrDataRegs = ((DriverMsgResponseModbusReadRegs)e.Message).ReadRegisters;
                if (m_CacheOldDataRecord)
                {
                    // Special handling for the full buffer case
                    // Cache the most recently (current) written downloaded record for later processing
                    // at this time the buffer index in portable is increments, this allows us to download all records properly

                    bool bImmediateDL = (m_BufferArrayList.Count == 0);

                    // cache the data
                    m_BufferArrayList.Add(arrDataRegs);
                    m_CacheOldDataRecord = false;

                    // Log
                    int iStart = ModbusConvert.PlcAddressToZeroBasedAddress(30001);
                    DateTime timeStamp = ExpressConvert.IntToDateTime(ExpressConvert.ShortsToInt(arrDataRegs[iStart], arrDataRegs[iStart + 1])); // 30001
                    if (RealTimeServices.BufferDownloadLogging)
                    {
                        string log = timeStamp.ToString("d") + timeStamp.ToString(" HH:mm:ss");
                        Log(false, false, string.Format("BufferDL #3 Cached the oldest data record from data buffer {0}, m_BufferArrayList.Count is {1}", log, m_BufferArrayList.Count));
                    }

                    if (bImmediateDL)
                        StartBufferDownload();
                    else
                        DownloadTheNextRecordFromBuffer();
                    return;
                }

                bool stopBufferDownload = false;
                SaveBufferData(arrDataRegs, ref stopBufferDownload);

                // SaveBufferData has already finished the download when it sets the stop flag.
                // Continuing here would queue reads for a download that has ended.
                if (stopBufferDownload)
                    return;

                // When a live sample is likely due, the live record (index -1) is read before the
                // next buffered one. This keeps buffered and live data contiguous in time.
                if (CheckForNewData())
                {
                    // Special case handling, when we are downloading historic data while real time data is still being read
                    // at this point we need to save the last record read to make sure that the time stamps are juxtaposed to each other
                    // in other words, buffer + real time must fit seemless
                    SendGetBufferDataCommands(-1, true);
                }
                else
                {
                    DownloadTheNextRecordFromBuffer();
                }
            }
            catch (Exception ex)
            {
                DiagnosticServices.Log(ex);
            }
        }

        /// <summary>
        /// Saves data.
        /// </summary>
        /// <param name="record">The data array.</param>
        /// <param name="stopBufferDownload">Indicates whether saving data should stop.</param>
        /// <returns>True if data was saved or was already present, false otherwise.</returns>
        protected bool SaveBufferData(short[] record, ref bool stopBufferDownload)
        {
            bool saved = false;
            DataSetWriter writer;
            int iStart, locationId;

            // time stamp first
            iStart = ModbusConvert.PlcAddressToZeroBasedAddress(30001);
            DateTime tstamp = ExpressConvert.IntToDateTime(ExpressConvert.ShortsToInt(record[iStart], record[iStart + 1])); // 30001

            // A record whose timestamp equals the previous one is an immediate repeat. It is
            // reported as handled without writing, so the download moves on.
            if (tstamp == m_LastBufferRecordTimeStamp)
            {
                if (RealTimeServices.BufferDownloadLogging)
                {
                    string log = tstamp.ToString("d") + tstamp.ToString(" HH:mm:ss");
                    Log(false, false, string.Format(Strings.LogBufferDLDuplicateData, m_RecordIndex, log));
                }
                return true;
            }

            // now position number
            iStart = ModbusConvert.PlcAddressToZeroBasedAddress(30005);
            // The position number is a 32-bit value in registers 30005 and 30006 and determines
            // the record's location.
            int iPosition = ExpressConvert.ShortsToInt(record[iStart], record[iStart + 1]); // 30005:30006
            locationId = GetPositionLocationID(iPosition);

            writer = new DataSetWriter();
            writer.DataCollectionType = DataCollectionTypes.Downloaded;
            writer.InstrumentContactID = m_statusContact.ContactID;
            writer.InstrumentID = m_statusContact.InstrumentID;
            writer.LocationID = locationId;
            writer.DataType = DataTypes.SampleTime;
            writer.Units = m_inputSampleTime.Units;

            // check duplicate time stamps
            if (writer.HasDataPoint(tstamp))
            {
                stopBufferDownload = true;
                string log = tstamp.ToString("d") + tstamp.ToString(" HH:mm:ss");
                Log(false, false, string.Format(Strings.RTDuplicateDataPoint, log));
                FinishBufferDownload(true);
                return true;
            }

            // Without portable use, records from another location are skipped unless a manifold
            // controller moves between positions. The timestamp is still recorded so the next
            // record is not mistaken for a repeat.
            if (!m_PortableUsage)
            {
                m_LastBufferRecordTimeStamp = tstamp;
                if (!m_ManifoldController && locationId != m_cfgContact.LocationID)
                {
                    Log(false, false, string.Format(Strings.LogBufferDLLocationMismatch, locationId, m_cfgContact.LocationID));
                    return false;
                }
            }
            m_LastBufferRecordTimeStamp = tstamp;

            // With portable use, the record's location must be a location marked valid for
            // portables.
            if (m_PortableUsage && !IsPortableLocationValid(locationId))
            {
                Log(false, false, string.Format(Strings.LogBufferDLInvalidLocation, locationId));
                return false;
            }

            saved = SaveData(record, true, ref writer, ref stopBufferDownload, ref tstamp);
            // SaveData may also end the download, for example on data the subclass will not
            // accept.
            if (stopBufferDownload)
            {
                FinishBufferDownload(stopBufferDownload);
            }

            if (saved)
            {
                // The saved count is only reported in the completion log and is reset on Start.
                m_NumberOfBufferRecordsSaved++;
                string log = tstamp.ToString("d") + tstamp.ToString(" HH:mm:ss");
                Log(false, false, string.Format(Strings.LogBufferDLRecordedData, m_RecordIndex, log));
            }
            return saved;
        }

        /// <summary>
        /// Sends commands to get data buffer records.
        /// </summary>
        /// <param name="recordIndex">The index of the record to get.</param>
        /// <param name="checkRTData">Indicates whether to check real-time data.</param>
        protected void SendGetBufferDataCommands(short recordIndex, bool checkRTData = false)
        {
            if (m_msgBuilder == null)
            {
                return;
            }

            // validation

            if (recordIndex < -1)
                return;

            // An index of -1 selects the live record instead of a stored one.
            if (RealTimeServices.BufferDownloadLogging)
                Log(false, false, string.Format("Send command to get record at index {0}", recordIndex));

            // The first read of a download waits 10 s, while each later read waits only 50 ms once
            // a record has been cached.
            int iDelayBeforeGetRecord = Eval.IIf(m_BufferArrayList.Count == 0, 10000, 50);

            LorledorStarModbusMsgCommandID cmdSetDataIndexID = LorledorStarModbusMsgCommandID.SetDataIndex;
            // The index is set first and GetData follows. The queue sends them strictly in order,
            // so the read always uses the index just set.
            QueueMessage(m_msgBuilder.BuildMessage(cmdSetDataIndexID, recordIndex),
                (int)cmdSetDataIndexID, iDelayBeforeGetRecord, 2, 1000, null, m_delTimeoutRestart);

            LorledorStarModbusMsgCommandID cmdGetDataID = LorledorStarModbusMsgCommandID.GetData;
            // With checkRTData the response is handled as a live record inside the download logic;
            // otherwise it is saved as a buffered record.
            QueueMessage(m_msgBuilder.BuildMessage(cmdGetDataID),
                (int)cmdGetDataID, m_BufferDownloadDelay, 2, 1000, checkRTData ? m_delResponseBufferDownload : m_delResponseDataBuffer, m_delTimeoutRestart);
        }

        /// <summary>
        /// Saves the oldest record in the buffer.
        /// </summary>
        protected void CacheOldestRecord()
        {
            if (RealTimeServices.BufferDownloadLogging)
                Log(false, false, string.Format("BufferDL #3: CacheOldestRecord from data buffer..."));

            // The flag makes the next buffered response go to the cache instead of being saved.
            // Index 0 is the oldest record.
            m_CacheOldDataRecord = true;
            SendGetBufferDataCommands(0);
        }

        /// <summary>
        /// Begins downloading the data buffer.
        /// </summary>
        protected void StartBufferDownload()
        {
            // The download runs from the newest index, count − 1, down to 0. For example, 100
            // records start at index 99.
            m_RecordIndex = (short)(m_NumberOfBufferRecords - 1);
            m_CacheOldDataRecord = false;
            Log(true, false, string.Format(Strings.LogBufferDLStart, m_NumberOfBufferRecords, m_RecordIndex));
            SendGetBufferDataCommands(m_RecordIndex);
        }

        /// <summary>
        /// Downloads the next record from the data buffer.
        /// </summary>
        protected void DownloadTheNextRecordFromBuffer()
        {
            m_CacheOldDataRecord = false;
            // Both values move together, so the number of remaining records always equals the
            // index plus one.
            m_RecordIndex--;
            m_NumberOfBufferRecords--;

            if (m_RecordIndex >= 0)
            {
                if (RealTimeServices.BufferDownloadLogging)
                    Log(false, false, string.Format("BufferDL #4: Downloading data record at index {0} from data buffer...", m_RecordIndex));
                SendGetBufferDataCommands(m_RecordIndex);
            }
            else
            {
                // if the buffer is full and records were cached, save the cached records now
                if (m_BufferIsFull && m_BufferArrayList.Count > 0)
                {
                    m_RecordIndex = 0;

                    // Reverse the buffer array, so we can save the oldest record to the database first
                    m_BufferArrayList.Reverse();
                    bool stopBufferDownload = false;
                    foreach (short[] record in m_BufferArrayList)
                    {
                        SaveBufferData(record, ref stopBufferDownload);
                        if (stopBufferDownload)
                            return;
                    }
                }
                // The download is finished even when nothing was cached, which returns the driver
                // to live polling.
                FinishBufferDownload(false);
            }
        }

        /// <summary>
        /// Determines whether the specified portable location is valid.
        /// </summary>
        /// <returns>True if the location is valid, false otherwise.</returns>
        protected bool IsPortableLocationValid(int location)
        {
            // The location number is used directly as an index into the location list. A number
            // beyond the list, or an empty entry, counts as not valid.
            if (location < LocationServices.Items.Count)
            {
                ConfigLocation cfg = LocationServices.Items[location];
                if (cfg != null)
                {
                    return cfg.ValidForPortables;
                }
            }
            return false;
        }

        /// <summary>
        /// Checks whether there is new data on the instrument.
        /// </summary>
        /// <returns>True if there is new data on the instrument, false otherwise.</returns>
        protected bool CheckForNewData()
        {
            // This expects a live check to have happened during the download. Value throws if none
            // has.
            TimeSpan d = DateTime.Now - m_LastRealTimeDataCheck.Value;
            int iSampleTime = (m_SampleTime + m_HoldTime);
            // A live read is due after half the sample period plus a margin of 3 s for periods
            // under 20 s, otherwise 5 s. Integer division applies. For example, 60 s gives 30 + 5
            // = 35 s, and 15 s gives 7 + 3 = 10 s.
            if (d.TotalSeconds > iSampleTime / 2 + (iSampleTime < 20 ? 3 : 5))
                return true;
            return false;
        }

        /// <summary>
        /// Stops the buffer download.
        /// </summary>
        /// <param name="abort">Indicates whether to abort the process.</param>
        protected void FinishBufferDownload(bool abort)
        {
            LorledorStarModbusMsgCommandID cmdID;
            // The elapsed time is measured from when the first buffered record was taken, which is
            // set outside this class's shown methods.
            TimeSpan dt = DateTime.Now - m_BufferFirstRecordTime;

            // Update log
            Log(true, false, string.Format(Strings.LogBufferDLComplete, m_NumberOfBufferRecordsSaved, dt.ToString()));

            // Cache the last real time record timestamp before we change buffer state to IDLE
            var lastTimeStamp = m_LastRTRecordTimeStamp;

            // Reset buffer related variables...
            m_RecordIndex = -1;
            m_BufferArrayList.Clear();
            m_CacheOldDataRecord = false;
            m_LastRecordCount = 0;
            m_BufferIsFull = false;
            m_LastRTRecordTimeStamp = null;
            m_LastBufferRecordTimeStamp = DateTime.Now;

            // The instrument's buffer is deleted only when the contact is configured for it. That
            // deletion is queued before live sampling resumes.
            if (m_cfgContact.DeleteDataBufferEnabled)
            {
                // clear data buffer...
                cmdID = LorledorStarModbusMsgCommandID.DeleteData;
                QueueMessage(m_msgBuilder.BuildMessage(cmdID), (int)cmdID, 0, 2, 1000, null, m_delTimeoutRestart);
            }

            // resume real-time sampling...
            DateTime tstampNow = DateTime.Now;
            cmdID = LorledorStarModbusMsgCommandID.SetDataIndex;
            // Setting the index back to -1 points the instrument at live data again.
            QueueMessage(m_msgBuilder.BuildMessage(cmdID, (short)-1), (int)cmdID, 0, 2, 500, null, m_delTimeoutRestart);

            // Grab an actual data record now, so that if we last write the buffer record to a two-minute boundary, so that when we
            // issue GetData command for the actual record, we can detect it's a new record and save it if it's valid for current location ID.
            TimeSpan? deltaTotal = tstampNow - lastTimeStamp;
            // With no live timestamp from this download, the difference is null and no extra read
            // is queued. Otherwise a read is queued when more than one sample period has passed,
            // so a record completed during the download is not missed.
            if (deltaTotal.HasValue)
            {
                if (deltaTotal.Value.TotalSeconds > (m_SampleTime + m_HoldTime))
                {
                    cmdID = LorledorStarModbusMsgCommandID.GetData;
                    QueueMessage(m_msgBuilder.BuildMessage(cmdID), (int)cmdID, 0, 2, 500, m_delResponseData, m_delTimeoutRestart);
                }
            }
            
            // Go back into existing loop
            StartInstrumentPoll(0);
        }

        /// <summary>
        /// Starts polling an instrument.
        /// </summary>
        /// <param name="delay_in_ms">The delay in milliseconds. Defaults to 15 seconds.</param>
        protected virtual void StartInstrumentPoll(int delay_in_ms = 15000)
        {
            bool bGetStatus = false;
            // If the queue already holds a GetSerialNumber command, the status poll is already
            // under way and no second poll loop is started.
            foreach (object objElement in m_qMessages)
            {
                if (((DriverMsgTagRt)((DriverMsg)objElement).Tag).CommandID == (int)LorledorStarModbusMsgCommandID.GetSerialNumber)
                {
                    bGetStatus = true;
                }
            }
            if (!bGetStatus)
            {
                LorledorStarModbusMsgCommandID cmdGetStatusID = LorledorStarModbusMsgCommandID.GetSerialNumber;
                // Each poll restarts the running cycle through m_delResponseRunning. A timeout
                // restarts the driver.
                QueueMessage(m_msgBuilder.BuildMessage(cmdGetStatusID), (int)cmdGetStatusID, delay_in_ms, 2, 500, m_delResponseRunning, m_delTimeoutRestart);
            }
        }

        #endregion

    }
}
