/*
 * Base class for real-time data-collector drivers. The instrument point raises sample and message
 * events, and their handlers store the newest record or status under a lock and set a volatile
 * flag. Each Service pass initializes the driver, starts the instrument when needed, and consumes
 * those flags. For a sample, it copies the record, asks for a buffer download if there is a gap
 * since the last saved record, and saves the data through the abstract SaveData. Start and Stop
 * toggle shouldBeRecording, which gates all sample and status handling. Assigning InstrumentPoint
 * rewires the event handlers and checks the model name against ExpectedModuleName, and Initialize
 * will not proceed until that check passes.
 */
using System;
using System.Collections.Concurrent;
using System.Collections.Generic;
using System.Linq;
using Instrumentation.Drivers;
using Instrumentation;
using Logging;
using Bribelio.Core.Collections;
using LORLEDOR.DataStructures;
using LORLEDOR.Instrument.Class;
using DortaTra.Database.DataSets;
using DortaTra.Database.Instrumentation.Devices;
using DortaTra.Database.Instrumentation.Drivers;
using DortaTra.DataStructures.DataSets;
using DortaTra.DataStructures.Instrumentation.Devices;
using DortaTra.DataStructures.Instrumentation.Drivers;
using ExpressDconTester.ExpressWrappers;
using Units = DortaTra.DataStructures.DataSets.Units;
using Strings = DortaTra.Core.Strings;
using MessageType = LORLEDOR.Core.MessageType;

namespace DortaTra.Instrumentation.Drivers.Lorledor.DataCollector
{
    /// <summary>
    /// Derived classes supply the module name, the instrument id, settings refresh, buffer download
    /// and the actual data save; this class coordinates when those are called.
    /// </summary>
    public abstract class DriverRtDataCollectorBase : DriverRt
    {

        /// <summary>
        /// Guards lastRecord, which OnNewSample writes on the instrument event thread and Service
        /// reads when copying channel data.
        /// </summary>
        public readonly object recordLock = new object();
        /// <summary>
        /// Guards lastStatus between SetStatus and the ProcessStatus call made from Service.
        /// </summary>
        private readonly object statusLock = new object();
        /// <summary>
        /// Keys and key values used to look up driver settings by name.
        /// </summary>
        public const string HoldTimeSettingKey = "Hold Time";
        public const string InitialDelaySettingKey = "Initial Delay";
        public const string SampleCycleSettingKey = "Sample Cycle";
        public const string InstrumentTypeSettingKey = "Instrument Type";
        public const string DataCollectorPortableModeSettingKey = "Portable Mode";
        public const string DataCollectorInstrumentPointSettingKey = "DataCollector InstrumentPoint";
        public const string DataCollectorIcpDas7017PointKeyValue = "IcpDas7017Point";
        public const string DataCollectorIcpDas7045PointKeyValue = "IcpDas7045Point";
        public const string DataCollectorApexZPointKeyValue = "ApexZPoint";
        public const string DataCollectorDriverSettingKey = "DataCollector Driver";
        public const string DataCollectorDcon7017DriverKeyValue = "Dcon7017Driver";
        public const string DataCollectorDcon7045DriverKeyValue = "Dcon7045Driver";
        public const string DataCollectorSocketDriverKeyValue = "SocketDriver";
        public const string RemoteBufferDownloadSettingKey = "Remote Buffer Download";
        public const string LocationSettingKey = "Location Number";
        /// <summary>
        /// Defaults and bounds for the hold and sample time parameters, with the keys used to
        /// exchange them.
        /// </summary>
        public const int ParamHoldTimeDefault = 0;
        public const string ParamHoldTimeExpressKey = "hold_time";
        public const int ParamHoldTimeMax = 86399;
        public const int ParamHoldTimeMin = 0;
        public const string ParamPortableEnableKey = "portable_enable";
        public const int ParamSampleTimeDefault = 60;
        public const string ParamSampleTimeKey = "sample_time";
        public const int ParamSampleTimeMax = 86399;
        public const int ParamSampleTimeMin = 30;
        public const string SampleTimeSettingKey = "Sample Time";
        public const string SlaveAddressSettingKey = "Slave Address";
        /// <summary>
        /// Full type name compared against the runtime type of a newly assigned point, so that
        /// generic points do not trigger re-initialization.
        /// </summary>
        private const string GenericPoint = "LORLEDOR.Instrument.Class.GenericPoint";
        /// <summary>
        /// When true, Service takes the location number from each record instead of leaving it at
        /// -1.
        /// </summary>
        protected bool portableMode;
        protected DateTime m_LastBufferRecordTimeStamp = DateTime.MinValue;
        /// <summary>
        /// Guards the pair EndDateTimeStamp and lastDownloadedRecordDateTime so readers see a
        /// consistent download range.
        /// </summary>
        protected object bufferDownloadDatetimeLock = new object();
        /// <summary>
        /// Compared with the stored instrument in Initialize and written back when it differs.
        /// </summary>
        protected string m_calDueDate = Core.Strings.CalDueDateNotSupported;
        /// <summary>
        /// Flow units pushed to the stored instrument in Initialize; starts as no unit.
        /// </summary>
        protected Units m_flowUnits = UnitTypes.None;
        #region  Public - BufferedRecords
        /// <summary>
        /// Created empty in the constructor.
        /// </summary>
        public ConcurrentQueue<IDeviceRecord> BufferedRecords { get; set; }
        #endregion
        #region  Private - communicating
        /// <summary>
        /// Communication state seen by the previous ProcessStatus call; the lost and regained
        /// transitions are detected by comparing against it.
        /// </summary>
        private volatile bool communicating;
        #endregion
        #region Protected - initialized
        /// <summary>
        /// Set by Initialize; while false, every Service pass calls Initialize again.
        /// </summary>
        protected volatile bool initialized = false;

        #endregion        
        #region Private - instrumentModuleIsValid
        /// <summary>
        /// Set only in SetOrChangeInstrumentPoint from the model name check; Initialize returns
        /// false at once while this is false.
        /// </summary>
        private bool instrumentModuleIsValid = false;

        #endregion
        #region - Public - InstrumentPoint
        /// <summary>
        /// Backing field; replace it only through SetOrChangeInstrumentPoint so event handlers are
        /// moved off the old point.
        /// </summary>
        private IInstrumentPoint instrumentPoint;
        private readonly object instrumentLock = new object();

        /// <summary>
        /// Assigning this runs the full rewire-and-validate logic, not a plain field store.
        /// </summary>
        public IInstrumentPoint InstrumentPoint
        {
            get
            {
                return instrumentPoint;
            }
            set
            {
                SetOrChangeInstrumentPoint(value);
            }
        }

        #endregion
        #region - Public - lastRecord
        // Holds the record after Collect.
        public IDeviceRecord lastRecord = null;
        #endregion
        #region - Private - lastStatus
        /// <summary>
        /// Latest status reported by the instrument; read and written only under statusLock.
        /// </summary>
        private IDeviceStatus lastStatus = null;
        #endregion
        #region - Public - newSample
        // A flag that notifys Start thread of new sample
        public volatile bool newSample = false;
        #endregion
        #region - Private - newStatus
        /// <summary>
        /// Set by SetStatus and cleared by Service before it processes lastStatus.
        /// </summary>
        private volatile bool newStatus = false;
        #endregion
        /// <summary>
        /// One-shot flag: set when the model name does not match, logged once by Service, then
        /// cleared.
        /// </summary>
        private bool reportWrongInstrument;
        #region - Protected - shouldBeRecording
        /// <summary>
        /// True between Start and Stop; OnNewSample drops records and Service skips saving while
        /// this is false.
        /// </summary>
        protected bool shouldBeRecording = false;
        #endregion
        #region - Private - started
        /// <summary>
        /// True after StartInstrumentOnController succeeds; Stop and re-assignment of the point
        /// reset it, which lets Service restart the instrument.
        /// </summary>
        private volatile bool started = false;
        #endregion
        #region - Public - EndDateTimeStamp
        /// <summary>
        /// End of the most recent buffer download range, one second before the sample that exposed
        /// the gap.
        /// </summary>
        public DateTime EndDateTimeStamp;
        #endregion
        #region - Public - lastDownloadedRecordDateTime
        /// <summary>
        /// Start of the most recent buffer download range, taken from the last saved record time.
        /// </summary>
        public DateTime lastDownloadedRecordDateTime;
        #endregion
        #region - Public - InstrumentDisconnectDetected
        /// <summary>
        /// Set when ProcessStatus sees communication lost; cleared when Service handles a new
        /// sample.
        /// </summary>
        public bool InstrumentDisconnectDetected;
        #endregion
        #region - Protected - previouslyStopped
        /// <summary>
        /// Set by Stop so the next Start saves the point's settings once before recording again.
        /// </summary>
        protected bool previouslyStopped = false;
        #endregion

        /// <summary>
        /// Raised by RebuildInstrument with this driver as the argument.
        /// </summary>
        public event Action<DriverRtDataCollectorBase> OnInstrumentRebuild;
        
        //Log queue is created here so it will be thread safe. 
        //It is checked and drained by the ServiceThread
        public ConcurrentQueue<(bool ShowTimeStamp, bool HighLight, string Message)> logQueue = new ConcurrentQueue<(bool ShowTimeStamp, bool HighLight, string Message)>();
        /// <summary>
        /// Held while LogFromSafeQueue drains logQueue, so concurrent drains cannot interleave
        /// messages.
        /// </summary>
        public Object LogLock = new object();

        /// <summary>
        /// Resets every state flag to its idle value and creates an empty buffer queue.
        /// </summary>
        protected DriverRtDataCollectorBase()
        {
            portableMode = false;
            communicating = false;
            initialized = false;
            newSample = false;
            newStatus = false;
            started = false;
            instrumentModuleIsValid = false;
            shouldBeRecording = false;
            lastRecord = null;
            lastStatus = null;
            BufferedRecords = new ConcurrentQueue<IDeviceRecord>();
        }

        /// <summary>
        /// Substring that the instrument's model name must contain for the point to count as valid.
        /// </summary>
        public abstract string ExpectedModuleName { get; }

        /// <summary>
        /// Check to see if the Instrument has updated settings, and if there are updates, then update the setpoint.
        /// </summary>
        public abstract void CheckForUpdatedSettings();

        /// <summary>
        /// Used when the status contact has no instrument id (-1), and to look up the last saved
        /// record timestamp.
        /// </summary>
        public abstract int GetInstrumentId();

        /// <summary>
        /// Receives the gap range that Service computes when MissingRecords reports missing
        /// samples.
        /// </summary>
        protected abstract void StartDataBufferDownload(DateTime start, DateTime end);

        //Called from the NewMessage function.... to update the status.
        protected virtual void OnUpdateStatus(DriverMsgRtUpdateStatus msgUpdateStatus) { }

        //OnMessage is being updated to include handlers for our messages
        public override bool HandleMessage(DriverMsg msg)
        {
            // Base handlers get the first chance; only messages they do not consume reach the
            // status and clock cases.
            if (base.HandleMessage(msg)) return true;

            if (msg is DriverMsgRtUpdateStatus)
            {
                OnUpdateStatus((DriverMsgRtUpdateStatus)msg);
            }
            //If we need to update the clock.
            else if (msg is DriverMsgRtUpdateClock)
            {
                // Called with no time string; the base UpdateClock does nothing and returns false.
                UpdateClock();
            }
            else
            {
                return false;
            }
            return true;
        }
        /// <summary>
        /// Default does nothing and reports false; derived drivers override it to set the
        /// instrument clock.
        /// </summary>
        public virtual bool UpdateClock(string time = null) { return false; }

        /// <summary>
        /// One pass of the driver loop. Several steps run in order: initialize, start, save the
        /// pending sample, process the pending status, then drain queued logs. Always returns
        /// false.
        /// </summary>
        public override bool Service()
        {
            if (!initialized)
            {
                // Driver status is refreshed only on the pass where initialization succeeds.
                if (Initialize())
                {
                    UpdateDriverStatus();
                }
                //Log any issues, and reset the flags.
                else if(reportWrongInstrument)
                {
                    // Logged once per mismatch, because SetOrChangeInstrumentPoint sets the flag
                    // and it is cleared here.
                    Log(false, true, "Unexpected Instrument Encountered");
                    reportWrongInstrument = false;
                }
            }

            if (initialized && shouldBeRecording)
            {
                UpdateStatusWindow();
                // Retries the start on each pass until it succeeds, unless the point already
                // reports running or a derived class enables usersEnabled.
                if (!started && InstrumentPoint?.Structure?.Status?.Running != true && !usersEnabled)
                {
                    StartInstrumentOnController();
                }
            }
            
            // Capture newSample flag for eventual mutual exclusion
            if (newSample && shouldBeRecording)
            {
                // Samples stamped at or before the last start are ignored, e.g. start at 10:00:00
                // UTC and sample at 09:59:30 UTC. In that case newSample stays set and this check
                // repeats until OnNewSample replaces the record.
                bool recordedBeforeStart;
                lock (recordLock)
                {
                    // If m_LastUTCStartTimeStamp is null, the lifted comparison is false, so every
                    // sample is processed.
                    recordedBeforeStart = lastRecord.TimeStamp.HasValue
                        && m_LastUTCStartTimeStamp >= lastRecord.TimeStamp.Value.DateTime.ToUniversalTime();
                }
                if (!recordedBeforeStart)
                {
                    // Cleared before copying, so a sample that arrives during the save sets the
                    // flag again and is picked up on the next pass.
                    newSample = false;
                    IDictionary<int, string> channelDataDictionary = new Dictionary<int, string>();
                    DateTime timestamp = DateTime.MinValue;
                    int location = -1;
                    IDeviceStatus status = null;
                    // To be used when checking if channel enabled, which then calculates user count
                    List<bool> enabledChannels = new List<bool>();
                    // The copy is taken under the lock so OnNewSample cannot swap lastRecord
                    // midway; the slow save below then runs without holding it.
                    lock (recordLock)
                    {
                        foreach (IChannelRecord data in lastRecord.Channels)
                        {
                            channelDataDictionary.Add(data.Id, data.Value);
                            enabledChannels.Add(data.Settings.Enabled);
                        }
                        if (lastRecord.TimeStamp != null)
                        {
                            timestamp = lastRecord.TimeStamp.Value.DateTime;
                        }
                        
                        if (portableMode)
                        {
                            location = lastRecord.Location;
                        }
                        status = lastRecord.InstrumentStatus;
                    }

                    // A record without a timestamp leaves MinValue here and skips the gap check.
                    if (timestamp != DateTime.MinValue)
                    {
                        // Signal start of fill in for sample time not matching current time
                        if (MissingRecords(timestamp))
                        {
                            // Use configured range from last record, to most recent record per sample time rate
                            DateTime startDateTimeStamp;
                            DateTime endDateTimeStamp;
                            // The range runs from the last saved record to one second before this
                            // sample. Example: last saved 10:00:00 and sample 10:05:00 gives
                            // 10:00:00 to 10:04:59, so the current sample, saved below, is not
                            // downloaded twice.
                            lock (bufferDownloadDatetimeLock)
                            {
                                EndDateTimeStamp = timestamp.AddSeconds(-1);
                                endDateTimeStamp = EndDateTimeStamp;
                                lastDownloadedRecordDateTime = m_LastRTDataRecordSaved;
                                startDateTimeStamp = lastDownloadedRecordDateTime;
                            }
                            // Requested before SaveRealTimeData, because that call moves
                            // m_LastRTDataRecordSaved forward to this sample's time.
                            StartDataBufferDownload(startDateTimeStamp, endDateTimeStamp);
                        }
                    }
                    // Receiving a sample shows the instrument is reachable again.
                    InstrumentDisconnectDetected = false;
                    SaveRealTimeData(channelDataDictionary, timestamp, location, status, enabledChannels);
                }
            }
            if (newStatus && shouldBeRecording)
            {
                newStatus = false;
                // Held for the whole call so SetStatus cannot replace lastStatus while it is being
                // processed.
                lock (statusLock)
                {
                    ProcessStatus(lastStatus);
                }
            }

            //We have to do this after we service everything to avoid race conditions.
            if(logQueue.Count > 0)
            {
                // Runs after the other work in the pass, so messages queued during this pass are
                // included.
                LogFromSafeQueue();
            }

            return false;
        }

        /// <summary>
        /// Drains the log from the message queue and adds it to the logged message
        /// </summary>
        private void LogFromSafeQueue()
        {
            //Since the Log function doesn't block the driver thread, we limit our loop iterations
            //at a given time since each iteration is a sync operation.
            int iterations = 0;
            // The lock covers the while loop. At most 10 messages are logged per pass; the rest
            // stay queued for later passes.
            lock(LogLock)
            while ((logQueue.Count > 0) && iterations++ < 10)
            {
                if (logQueue.TryDequeue(out (bool ShowTimeStamp, bool HighLight, string Message) args))
                {
                    Log(args.ShowTimeStamp, args.HighLight, args.Message);
                }
            }
        }

        // Defines behavior when Start command is first issued
        public override bool Start()
        {
            try
            {
                // Set first so OnNewSample accepts samples even when initialization is still
                // pending.
                shouldBeRecording = true;
                if (previouslyStopped)
                {
                    // After a Stop, the point's current settings are saved before recording
                    // resumes; the flag makes this happen once.
                    InstrumentPoint.SaveSettings();
                    previouslyStopped = false;
                }

                this.Log(false, false, Core.Strings.LogDriverRTDriverStarted);
                this.CheckForUpdatedSettings();

                // Not yet initialized: the Starting state makes Initialize call Start again once
                // it succeeds.
                if (!initialized)
                {
                    this.UpdateDriverState(DriverState.Starting);
                    // A null start time disables the before-start sample filter in Service.
                    m_LastUTCStartTimeStamp = null;
                    return false;
                }

                // Already running: only the start time is refreshed, so samples older than this
                // moment are skipped.
                if (this.DriverState == DriverState.Running)
                {
                    m_LastUTCStartTimeStamp = DateTime.UtcNow;
                    return true;
                }

                bool result = StartInstrumentOnController();

                // The start time is recorded only on success; a failed start clears it.
                m_LastUTCStartTimeStamp = result ? (DateTime?)DateTime.UtcNow : null;
                return result;
            }
            catch (Exception)
            {
                // Any exception counts as a failed start and clears the start time.
                m_LastUTCStartTimeStamp = null;
                return false;
            }
        }

        // Defines behavior when Stop command is first issued
        public override void Stop()
        {
            // Cleared first so OnNewSample stops accepting records immediately.
            shouldBeRecording = false;

            previouslyStopped = true;
            // Contact status, sampling flag and controller stop are updated only on the transition
            // into Stopped, so repeated Stop calls do nothing more.
            if (this.DriverState != DriverState.Stopped)
            {
                this.UpdateDriverState(DriverState.Stopped);
                DataSetServices.UpdateInstrumentContactStatuses(m_statusContact.ContactID, DataCollectionTypes.Continuous, DataCollectionState.Stopped, string.Empty);
                started = false;
                m_cfgContact.Sampling = false;
                // Local control is re-enabled only when the controller confirms the stop and
                // production mode is off.
                if (InstrumentControllerService.StopInstrument(InstrumentPoint.Id))
                {
                    Log(true, false, Core.Strings.LogDriverRTInstrumentStopped);

                    //During troubleshooting, a number of engineers wanted to be able to stop the instrument
                    //and have their program interact with the instrument, but MCS would reset the instrument right
                    //after a stop 
                    if (!RealTimeServices.ProductionMode)
                        InstrumentPoint.ProcessCommand("EnableLocalControl", Enumerable.Empty<KeyValuePair<string, string>>());
                }
            }
        }

        /// <summary>
        /// Hook called by ProcessStatus when communication is regained; empty by default.
        /// </summary>
        protected virtual void DeviceConnected() { }

        /// <summary>
        /// Creates or refreshes the stored instrument record, then loads the last saved timestamp
        /// and download range. Finally it dispatches on driver state. The return value is the
        /// initialized flag.
        /// </summary>
        protected virtual bool Initialize()
        {
            // Initialization waits until a point with a matching model name has been assigned.
            if (!instrumentModuleIsValid)
            {
                return false;
            }
            this.Log(false, false, Core.Strings.LogDriverRTInitializingInstrument);

            bool needToSave = false;
            //Add the instrument if needed.
            if (m_statusContact.InstrumentID == -1)
            {
                // -1 marks a contact with no instrument yet, so the id is taken from the derived
                // driver.
                m_statusContact.InstrumentID = GetInstrumentId();
            }

            ConfigInstrument instrument = InstrumentServices.Items.GetItemById(m_statusContact.InstrumentID);
            // If no DB instrument exists, add one
            if (instrument == null)
            {
                // A new record starts as never downloaded; initialized becomes true only if adding
                // it succeeds, otherwise Service retries.
                instrument = new ConfigInstrument(m_statusContact.InstrumentID, m_sModelName, 
                    InstrumentServices.MakeName(m_sModelName), 
                    DortaTra.DataStructures.Instrumentation.Devices.ConfigInstrument.NeverDownloadedDate, m_fFlowRate, m_flowUnits, m_siFirmwareVersion, m_calDueDate);
                if (InstrumentServices.Items.Add(instrument))
                {
                    initialized = true;
                }
            }
            else
            {
                // ... Otherwise update
                needToSave = false;
                //if the shipped version is different than the stored version, set the flag
                //to be able to update the stored version.

                if (instrument.FirmwareVersion != m_siFirmwareVersion)
                {
                    // Each field that differs from the driver's copy is updated, and needToSave
                    // ensures one Update call covers them all.
                    instrument.FirmwareVersion = m_siFirmwareVersion;
                    needToSave = true;
                }

                if (instrument.CalDueDate != m_calDueDate)
                {
                    instrument.CalDueDate = m_calDueDate;
                    needToSave = true;
                }

                // Flow rates are floating point, so differences up to 0.001 count as equal.
                if(Math.Abs(instrument.FlowRate - m_fFlowRate) >0.001)
                {
                    instrument.FlowRate = m_fFlowRate;
                    needToSave = true;
                }

                if (!instrument.FlowRateUnits.Equals(m_flowUnits))
                {
                    instrument.FlowRateUnits = m_flowUnits;
                    needToSave = true;
                }
                if (needToSave)
                {
                    InstrumentServices.Update(instrument.InstrumentID);
                }
                // An existing record always completes initialization, whether or not it needed
                // saving.
                initialized = true;
            }

            // Keeps the current value when the data set has no saved record for this instrument.
            m_LastRTDataRecordSaved = DataSetWriter.GetLastRecordTimestamp(GetInstrumentId()) ?? m_LastRTDataRecordSaved;

            lock (bufferDownloadDatetimeLock)
            {
                EndDateTimeStamp = DateTime.Now;
                // A never-downloaded instrument falls back to the last saved record time as the
                // start of the download range.
                lastDownloadedRecordDateTime = instrument.LastDownload.Equals(ConfigInstrument.NeverDownloadedDate) ? m_LastRTDataRecordSaved : instrument.LastDownload;
            }

            this.Log(false, false, Core.Strings.LogDriverRTInstrumentClockUpdated);

            // A pending Start finishes here; a stopped driver only hands local control back
            // outside production mode; any other state re-reads settings.
            if (this.DriverState == DriverState.Starting)
            {
                this.Start();
            }
            else if (this.DriverState == DriverState.Stopped)
            {
                if (!RealTimeServices.ProductionMode)
                    InstrumentPoint.ProcessCommand("EnableLocalControl", Enumerable.Empty<KeyValuePair<string, string>>());
            }
            else
            {
                CheckForUpdatedSettings();
            }
            return initialized;
        }

        /// <summary>
        /// Detects communication transitions by comparing the new flag with the communicating
        /// field. Service passes lastStatus under statusLock, so status and lastStatus are the same
        /// object here.
        /// </summary>
        protected virtual void ProcessStatus(IDeviceStatus status)
        {

            if (status != null)
            {
                // If the instrument was communicating, this is a fresh loss: it is marked stopped,
                // the alarm and error state is set, and a timestamped message is logged. If it was
                // already lost, only a highlighted message is logged.
                if (!lastStatus.Communicating)
                {
                    if (communicating)
                    {
                        DataSetServices.UpdateInstrumentContactStatuses(m_statusContact.ContactID, DataCollectionTypes.Continuous, DataCollectionState.Stopped, Strings.LogRTDriverInstrumentTimeout);

                        UpdateInstrumentAlarmStatus();
                        m_statusContact.DataCollectionErrorOccurred = true;
                        m_statusContact.MeasurementErrorOccurred = false;
                        m_statusContact.ErrorMessages.Clear();
                        m_statusContact.ErrorMessages.Add(Strings.LogRTDriverLostCommunications);
                        this.Log(true, true, Strings.LogRTDriverLostCommunications);
                        InstrumentDisconnectDetected = true;

                        UpdateDriverStatus();
                    }
                    else
                    {
                        this.Log(false, true, Strings.LogRTDriverLostCommunications);
                        InstrumentDisconnectDetected = true;
                    }
                }
                else if (!communicating)
                {
                    // Communication regained: errors are cleared before DeviceConnected and the
                    // status refresh.
                    m_statusContact.DataCollectionErrorOccurred = false;
                    m_statusContact.ErrorMessages.Clear();
                    
                    DeviceConnected();

                    UpdateDriverStatus();
                }
                // Stored last, so the next call compares against this status.
                communicating = status.Communicating;
            }
        }

        /// <summary>
        /// Reports a gap when the new sample is more than one sample time plus hold time after the
        /// last saved record. Example: sample 60 s and hold 0 s, a last save at 10:00:00 and a
        /// sample at 10:02:00 gives 120 &gt; 60, so true.
        /// </summary>
        protected virtual bool MissingRecords(DateTime currentSampleDateTime)
        {
            return (currentSampleDateTime.Subtract(m_LastRTDataRecordSaved).TotalSeconds > (m_SampleTime + m_HoldTime));
        }

        /// <summary>
        /// Called on each Service pass while initialized and recording; empty by default.
        /// </summary>
        public virtual void UpdateStatusWindow() { }

        /// <summary>
        /// Raises OnInstrumentRebuild with this driver; nothing happens when there are no
        /// subscribers.
        /// </summary>
        protected void RebuildInstrument()
        {
            //The driver manager subscribes to this event and will handle all the updates and views
            OnInstrumentRebuild?.Invoke(this);
        }

        /// <summary>
        /// Writes one record through the given writer. It returns true when the record was saved
        /// and may replace timestamp with the time actually recorded.
        /// </summary>
        protected abstract bool SaveData(IDictionary<int, string> channelDataDictionary, IDeviceStatus deviceStatus, ref DataSetWriter writer, ref bool stopBufferDownload, ref DateTime timestamp, IList<bool> enabledChannels = null);
        /// <summary>
        /// Stamps the instrument's last download time and writes the record through SaveData. On
        /// success it moves m_LastRTDataRecordSaved forward and copies data set errors to the
        /// contact. It then logs the record, adding the interval since the previous save when
        /// checking is enabled. Exceptions are logged, not thrown.
        /// </summary>
        protected void SaveRealTimeData(IDictionary<int, string> channelDataDictionary, DateTime timestamp, int location, IDeviceStatus status, IList<bool> enabledChannels)
        {
            // Without both contacts there is no destination for the data, so the sample is
            // dropped.
            if (m_cfgContact == null || m_statusContact == null)
            {
                return;
            }

            try
            {
                StringSet errors;
                ConfigInstrument instrument = InstrumentServices.Items.GetItemById(m_statusContact.InstrumentID);
                if (instrument == null)
                    return;

                // Updated before SaveData runs, so it changes even when the save then fails.
                instrument.LastDownload = DateTime.Now;
                InstrumentServices.Update(instrument.InstrumentID);

                DataSetWriter writer = new DataSetWriter();
                writer.DataCollectionType = DataCollectionTypes.Continuous;
                writer.InstrumentContactID = m_statusContact.ContactID;
                writer.InstrumentID = m_statusContact.InstrumentID;
                // Overwrite the configured location number with the reported one
                if (location > 0 && m_cfgContact.LocationID != location)
                {
                    // A positive location reported by a portable instrument overrides the
                    // configured one; -1 or 0 keeps the configured location.
                    writer.LocationID = location;
                }
                else
                {
                    writer.LocationID = m_cfgContact.LocationID;
                }
                
                bool stopBufferDownload = false;
                DateTime timestampOut = timestamp;
                TimeSpan recordTimeInterval = TimeSpan.Zero;
                
                // The timestamp goes in by reference, so the saved-record time follows whatever
                // SaveData settles on.
                if (SaveData(channelDataDictionary, status, ref writer, ref stopBufferDownload, ref timestampOut, enabledChannels))
                {
                    // MinValue means nothing has been saved yet, so the interval stays zero and
                    // the interval check below is skipped.
                    if (m_LastRTDataRecordSaved > DateTime.MinValue)
                    {
                        // in seconds, should be equal to the configured Sample Time
                        recordTimeInterval = timestampOut - m_LastRTDataRecordSaved;
                    }
                    m_LastRTDataRecordSaved = timestampOut;
                }
                else
                {
                    // A failed save leaves the last saved time and the contact errors untouched,
                    // and logs nothing.
                    return;
                }

                // Data collection errors replace the previous messages; measurement errors are
                // then appended after them.
                errors = writer.DataSetsLastWrittenTo.GetDataCollectionErrorMessages();

                m_statusContact.ErrorMessages.Clear();
                m_statusContact.DataCollectionErrorOccurred = errors.Count > 0;
                m_statusContact.ErrorMessages.AddRange(errors);

                errors = writer.DataSetsLastWrittenTo.GetMeasurementErrorMessages();

                m_statusContact.MeasurementErrorOccurred = errors.Count > 0;
                m_statusContact.ErrorMessages.AddRange(errors);

                UpdateDriverStatus();

                UpdateInstrumentAlarmStatus(writer.DataSetsLastWrittenTo);

                // Short date followed by 24-hour time
                string timestampForLog = timestampOut.ToString("d") + timestampOut.ToString(" HH:mm:ss");
                // The timestamp is the short date followed by a 24-hour time with no separator
                // between the two parts.
                string logMessage = string.Format(Strings.LogDriverRTRecordedData, timestampForLog);
                // Same limit as MissingRecords, e.g. 60 s sample plus 30 s hold allows up to 90 s
                // between saves.
                double maximumAllowedSampleTimeIntervalInSeconds = m_SampleTime + m_HoldTime;

                // With interval checking on, a 95 s interval against a 90 s limit is logged
                // highlighted with FAILED. The contact error messages are then not added to the
                // log line.
                if (RealTimeServices.CheckSampleTimeInterval && recordTimeInterval != TimeSpan.Zero)
                {
                    logMessage += $" interval = {recordTimeInterval.TotalSeconds} sec";
                    if (recordTimeInterval.TotalSeconds > maximumAllowedSampleTimeIntervalInSeconds)
                    {
                        logMessage += " FAILED";
                        Log(false, true, logMessage);
                    }
                    else
                    {
                        Log(false, false, logMessage);
                    }
                }
                else if (m_statusContact.ErrorMessages.Count <= 0)
                {
                    // Without interval checking, error-free records are logged plainly and the
                    // rest are highlighted with their errors joined by "; ".
                    Log(false, false, logMessage);
                }
                else
                {
                    logMessage += " (" + m_statusContact.ErrorMessages.ToString("; ") + ")";
                    Log(false, true, logMessage);
                }
            }
            catch (Exception Ex)
            {
                // Swallowed after logging, so one failed save does not stop the Service loop.
                DiagnosticServices.Log(Ex);
            }
        }
        /// <summary>
        /// Called from the instrument's message event. It stores the status under the lock, and the
        /// flag set afterwards tells Service to process it.
        /// </summary>
        protected void SetStatus(IInstrumentStructure instrumentStructure)
        {
            lock (statusLock)
            {
                lastStatus = instrumentStructure.Status;
            }
            this.newStatus = true;
        }
        
        /// <summary>
        /// Message types that do not parse into MessageType are ignored.
        /// </summary>
        private void OnNewMessage(IServiceMessage message)
        {
            // Convert string to enumerated value
            MessageType msgType = MessageType.None;
            if (!Enum.TryParse(message.Type, out msgType))
            {
                return;
            }

            // Process the message

            // update latest status and settings information received from the instrument
            if (msgType == MessageType.None || msgType == MessageType.UpdateStatus || msgType == MessageType.UpdateSettings)
            {
                // For these types the payload is expected to be an instrument structure; the cast
                // throws otherwise.
                IInstrumentStructure instrumentStructure = (IInstrumentStructure)message.Data;
                SetStatus(instrumentStructure);
            }
        }

        /// <summary>
        /// Stores the newest record for Service to save; a record that arrives before Service
        /// consumes the previous one replaces it.
        /// </summary>
        protected virtual void OnNewSample(IDeviceRecord record)
        {
            if (!shouldBeRecording)
            {
                return;
            }
                // lastRecord holds record content after Collect; Now run Save
            lock (recordLock)
            {
                this.lastRecord = record;
            }
            newSample = true;
        }

        private void SetOrChangeInstrumentPoint(IInstrumentPoint instrumentPoint)
        {
            // Serializes point changes so handlers are never attached to two points at once.
            lock (instrumentLock)
            {
                // Disconnect events if already set
                if (this.instrumentPoint != null)
                {
                    // Removing the handlers first prevents duplicate subscriptions when the same
                    // point is assigned again.
                    this.instrumentPoint.OnNewMessage -= OnNewMessage;
                    this.instrumentPoint.OnNewSample -= OnNewSample;
                }

                this.instrumentPoint = instrumentPoint;
                // A null point leaves the driver with no handlers, and the model name and validity
                // flag keep their earlier values.
                if (instrumentPoint == null)
                    return;

                if (InstrumentPoint != null && InstrumentPoint.Structure != null && InstrumentPoint.Structure.Settings != null 
                    && !string.IsNullOrEmpty(InstrumentPoint.Structure.Settings.ModelName))
                {
                    // When the point reports no model name, the validity flag keeps its earlier
                    // value.
                    m_sModelName = InstrumentPoint.Structure.Settings.ModelName;
                    // Added to set is valid
                    if (m_sModelName.Contains(ExpectedModuleName))
                        instrumentModuleIsValid = true;
                    else
                    {
                        instrumentModuleIsValid = false;
                        reportWrongInstrument = true;
                    }
                }
                
                // Connect events
                this.instrumentPoint.OnNewMessage += OnNewMessage;
                this.instrumentPoint.OnNewSample += OnNewSample;
                
                // Do not reinitialize the driver if the instrument point is generic
                if (instrumentPoint.GetType().ToString() != GenericPoint && shouldBeRecording)
                {
                    // Re-reads settings (if updated in instrument config and not just generated from default), updates state, sets started to false
                    CheckForUpdatedSettings();

                    // AFTER CheckForUpdatedSettings is called (i.e. updating Setpoint)
                    // driver state is set to initializing (evaluates to true in DriverHandler) and initialized is set to false.
                    if (!initialized)
                    {
                        // A driver that still needs initialization goes back to Starting and
                        // returns, so Initialize later calls Start.
                        this.UpdateDriverState(DriverState.Starting);
                        return;
                    }
                    // Cleared so Service starts the instrument again on the newly assigned point.
                    started = false;
                }

            }
        }

        /// <summary>
        /// Asks the controller to start the instrument, but only for an enabled contact. On success
        /// the driver becomes Running, started and the sampling flag are set, and remote control is
        /// enabled outside production mode.
        /// </summary>
        protected virtual bool StartInstrumentOnController()
        {

            if (m_cfgContact.Enabled)
            {
                // Read before the start call so the started message is logged only when the
                // instrument was not already sampling.
                bool alreadySampling = InstrumentPoint.Structure.Status.Sampling;

                if (InstrumentControllerService.StartInstrument(instrumentPoint.Id))
                {
                    this.UpdateDriverState(DriverState.Running);

                    //Send a log message if it started and we didn't already think it was started.
                    if (!alreadySampling)
                    {
                        this.Log(true, false, Core.Strings.LogDriverRTInstrumentStarted);
                    }
                    started = true;
                    m_cfgContact.Sampling = true;

                    //During troubleshooting, a number of engineers wanted to be able to stop the instrument
                    //and have their program interact with the instrument, but MCS would reset the instrument right
                    //after a stop 
                    if (!RealTimeServices.ProductionMode)
                        InstrumentPoint.ProcessCommand("EnableRemoteControl", Enumerable.Empty<KeyValuePair<string, string>>());
                    return true;
                }
            }
            // Reached for a disabled contact or a refused start; Service will try again on its
            // next pass.
            started = false;
            return false;
        }
        
        /// <summary>
        /// Returns false when no point is assigned; otherwise returns the command's result.
        /// </summary>
        public bool SetRemoteMode(bool value)
        {
            bool result = false;
            if(InstrumentPoint != null)
            {
                result = value ?
                InstrumentPoint.ProcessCommand("EnableRemoteControl", Enumerable.Empty<KeyValuePair<string, string>>()) :
                InstrumentPoint.ProcessCommand("EnableLocalControl", Enumerable.Empty<KeyValuePair<string, string>>());
            }
            return result;
        }

        /// <summary>
        /// Derived drivers return true to stop Service from starting the instrument automatically.
        /// </summary>
        protected virtual bool usersEnabled => false;
    }
}
