/*
 * Drives one instrument with particle channels for real-time data collection. It registers the
 * instrument with the instrument controller, pushes changed settings to it, and turns each record
 * or channel dictionary into data points through a dataset writer: sample time, sample volume, raw
 * channel values, and differential, summation, normalized and mass-concentration values. Start,
 * Initialize and CheckForUpdatedSettings prepare the channel settings dictionaries that
 * InitializeChannelInputs fills, and both SaveData overloads read and extend them under
 * recordLock. After setup, Initialize starts a background download of missed buffered records;
 * pages are fetched in order and queued on a static queue, which a static timer drains one record
 * per tick into the per-driver group writer. A per-instance timer keeps reporting an error while
 * the instrument's users-enabled flag blocks starting, and device status updates move the driver
 * between Running and Yielding.
 */
using System;
using System.Collections.Concurrent;
using System.Collections.Generic;
using System.Collections.ObjectModel;
using System.Diagnostics.Contracts;
using System.Globalization;
using System.Linq;
using System.Threading;
using System.Threading.Tasks;
using System.Timers;
using ExpressDconTester.ExpressWrappers;
using Instrumentation;
using Instrumentation.Drivers;
using DortaTra.Core;
using DortaTra.Database;
using DortaTra.Database.Database;
using DortaTra.Database.DataSets;
using DortaTra.Database.Instrumentation;
using DortaTra.Database.Instrumentation.Devices;
using DortaTra.Database.Locations;
using DortaTra.Database.Properties;
using DortaTra.DataStructures.DataSets;
using DortaTra.DataStructures.Instrumentation.Devices;
using DortaTra.DataStructures.Instrumentation.Drivers;
using DortaTra.DataStructures.Instrumentation.IO;
using DortaTra.Instrumentation.IO.DataCollector;
using Logging;
using LORLEDOR.Communication;
using LORLEDOR.DataStructures;
using LORLEDOR.Instrument.Class.ApexZPoint;

namespace DortaTra.Instrumentation.Drivers.Lorledor.DataCollector
{
    /// <summary>
    /// Per-instance state is the channel settings dictionaries, the status dictionary, the group
    /// writer and the users-enabled timer. The buffer queue and its worker timer are static, so
    /// buffer downloads from every instance of this driver share one drain.
    /// </summary>
    public class DriverRtApexZ : DriverRtDataCollectorBase
    {

        #region ApexZ Specific members and methods 
        public const int ParamSampleTimeMin = 6;
        /// <summary>
        /// DetermineStatus sets BadFlow when any status entry whose key exactly equals one of these
        /// strings is true; the match is case-sensitive because it uses the array's default string
        /// equality.
        /// </summary>
        public static readonly string[] FlowFaultStatusKeys = { "flow", "All Flow", "Bad Flow", "No Flow" };
        /// <summary>
        /// DetermineStatus sets BadLaser when any status entry with exactly one of these keys is
        /// true.
        /// </summary>
        public static readonly string[] LaserFaultStatusKeys = { "laser", "Laser All", "Laser Current", "Laser Power", "Laser Supply", "Laser Life" };
        /// <summary>
        /// DetermineStatus sets Service when any status entry with exactly one of these keys is
        /// true.
        /// </summary>
        public static readonly string[] ServiceFaultStatusKeys = { "service", "Photoamp All", "Photoamp Background", "Photoamp Supply", "Calibration Due Date" };
        /// <summary>
        /// Written as the slave-address entry of the default settings used when the instrument is
        /// added to the controller.
        /// </summary>
        private const int DefaultSlaveAddress = 1;
        /// <summary>
        /// Initialize sets m_LastRTDataRecordSaved this many seconds into the future, after it has
        /// captured the download window.
        /// </summary>
        public const int LatencyToleranceSeconds = 5;
        private const string SupportedModuleName = "ApexZ";
        /// <summary>
        /// Serves three purposes: the page size for historic download requests, the group writer's
        /// buffer size, and the threshold in SaveData that forces a flush. Because that check uses
        /// "greater than", the forced flush comes on every 101st write.
        /// </summary>
        protected static readonly int bufferPageSize = 100;
        /// <summary>
        /// Static queue shared by every instance. Item1 is the record and Item2 the configured
        /// location at queue time. Item3 is the driver that saves it, and Item4 marks the final
        /// record of the final page. Item5 is the download start time. Item6 holds a running total
        /// of records queued so far (Key) and a running count of those whose location differed
        /// (Value).
        /// </summary>
        protected static System.Collections.Concurrent.ConcurrentQueue<Tuple<IDeviceRecord, int, DriverRtApexZ, bool, DateTime, KeyValuePair<int, int>>> bufferQueue = new System.Collections.Concurrent.ConcurrentQueue<Tuple<IDeviceRecord, int, DriverRtApexZ, bool, DateTime, KeyValuePair<int, int>>>();
        /// <summary>
        /// Fires every 15 ms, about 66 times a second, and each tick dequeues at most one record.
        /// BulkSaveRecords starts it and the handler stops it when the queue is empty. Both do this
        /// under a lock on this timer.
        /// </summary>
        protected static System.Timers.Timer bufferWorker = new System.Timers.Timer(15) { AutoReset = true };
        /// <summary>
        /// Set when the instrument rejects a location. While it is set, ProcessRealTimeStatus keeps
        /// DataCollectionErrorOccurred true. CheckForUpdatedSettings clears it and the related
        /// errors once it has re-added the instrument.
        /// </summary>
        private bool invalidLocationOccurred = false;
        /// <summary>
        /// Starts at 100 ms. While the users-enabled flag blocks starting, each tick reports an
        /// error and lengthens the interval. Stop puts the interval back to 100 ms.
        /// </summary>
        private readonly System.Timers.Timer userEnabledTimer = new System.Timers.Timer(100);
        /// <summary>
        /// The interval grows only while it is below this cap. Starting from 100 ms with 30000 ms
        /// steps it goes 100, 30100, 60100, 90100 and then stays there, because 90100 is no longer
        /// below 90000.
        /// </summary>
        private readonly double userEnabledTimerMax = 90000; // equals about 1 sample cycle worth of time

        /// <summary>
        /// Minimum increase when we have to wait for instrument sampling to complete
        /// </summary>
        private readonly double userEnabledTimerIntervalIncrease = 30000;  // equals less than 25% of a sample cycle
        /// <summary>
        /// UpdateStatus replaces the whole contents on every status or real-time data update.
        /// Readers reach it through ReadOnlyStatusDictionary.
        /// </summary>
        private readonly IDictionary<string, bool> statusDictionary;

        /// <summary>
        /// Target settings for the sample time data set. It stays null until
        /// InitializeChannelInputs runs, so InitDataStatuses uses null-conditional calls on it.
        /// </summary>
        private InstrumentDataInputSettings sampleTimeInputSettings;
        private InstrumentDataInputSettings inputSampleVolume;
        /// <summary>
        /// Keyed by channel Id minus one and holds every channel. The four derived dictionaries
        /// below use the same keys but only hold particle channels, so they must only be indexed
        /// with keys of particle channels.
        /// </summary>
        private readonly IDictionary<int, InstrumentDataInputSettings> inputChannels;
        private readonly IDictionary<int, InstrumentDataInputSettings> inputCumulativeNormalizedParticleChannels;
        private readonly IDictionary<int, InstrumentDataInputSettings> inputDifferentialParticleChannels;
        private readonly IDictionary<int, InstrumentDataInputSettings> inputIAQMassConcentrationDataInputSettings;
        private readonly IDictionary<int, InstrumentDataInputSettings> inputSummationParticleChannels;
        /// <summary>
        /// Indexed by channel key. Each particle channel's entry holds a mass factor computed from
        /// its own size and the next particle channel's size, so the last particle channel's entry
        /// stays 0.
        /// </summary>
        protected double[] particleMass;
        /// <summary>
        /// Rebuilt by InitializeChannelInputs. Both SaveData overloads pass it counts and volume,
        /// and when Add returns true they write the accumulated sum to the summation data set.
        /// </summary>
        protected DortaTra.Database.Summation summationObj;
        /// <summary>
        /// Group writer for downloaded records. StartDataBufferDownload, SaveData and
        /// SaveCurrentDataPoints all lock on it, so configuring it and writing to it never run at
        /// the same time.
        /// </summary>
        private DataSetGroupWriter dataSetWriter;
        /// <summary>
        /// Counts the downloaded-record writes made by SaveData. After it passes bufferPageSize it
        /// goes back to 0 and that write is forced to flush.
        /// </summary>
        private int writeCount;

        /// <summary>
        /// The handler is attached once, for all instances, because both the timer and the queue it
        /// drains are static.
        /// </summary>
        static DriverRtApexZ()
        {
            bufferWorker.Elapsed += BufferWorker_Elapsed;
        }

        /// <summary>
        /// Concurrent dictionaries are used because the settings are touched from timer callbacks,
        /// the download task and status callbacks as well as from the caller's thread.
        /// </summary>
        public DriverRtApexZ()
        {
            this.inputChannels = new ConcurrentDictionary<int, InstrumentDataInputSettings>();
            this.inputDifferentialParticleChannels = new ConcurrentDictionary<int, InstrumentDataInputSettings>();
            this.inputIAQMassConcentrationDataInputSettings = new ConcurrentDictionary<int, InstrumentDataInputSettings>();
            this.inputSummationParticleChannels = new ConcurrentDictionary<int, InstrumentDataInputSettings>();
            this.inputCumulativeNormalizedParticleChannels = new ConcurrentDictionary<int, InstrumentDataInputSettings>();
            this.statusDictionary = new ConcurrentDictionary<string, bool>();
            // The group writer's buffer size matches the download page size.
            this.dataSetWriter = new DataSetGroupWriter { BufferSize = bufferPageSize };
            this.userEnabledTimer.AutoReset = true;
            // Each instance handles its own timer, so the error reporting in the handler applies
            // only to this driver's contact.
            this.userEnabledTimer.Elapsed += this.UserEnabledTimer_Elapsed;
        }

        /// <summary>
        /// Signals that the instruments user enabled flag is set due to instrument issues 
        /// and the engine should not be running
        /// </summary>
        protected override bool usersEnabled => this.ApexZPoint?.ApexZDeviceStatus?.UsersEnabled == true;

        /// <summary>
        /// Raised only by UpdateStatusWindow, with a fresh dictionary built from the instrument's
        /// structure status.
        /// </summary>
        public event System.Action<IReadOnlyDictionary<string, bool>> StatusesChanged;

        /// <summary>
        /// Null when InstrumentPoint is not that point type, so members that use it are written to
        /// tolerate null.
        /// </summary>
        public LORLEDOR.Instrument.Class.ApexZPoint.ApexZPoint ApexZPoint => this.InstrumentPoint as LORLEDOR.Instrument.Class.ApexZPoint.ApexZPoint;

        public override string ExpectedModuleName => SupportedModuleName;

        /// <summary>
        /// ReadOnlyDictionary wraps the live dictionary instead of copying it. Later UpdateStatus
        /// calls, including their Clear, show through a view obtained earlier.
        /// </summary>
        public IReadOnlyDictionary<string, bool> ReadOnlyStatusDictionary => new ReadOnlyDictionary<string, bool>(this.statusDictionary);

        /// <summary>
        /// Settings passed to the controller when CheckForUpdatedSettings adds the instrument. The
        /// portable-mode entry is added only when the real-time services report production mode.
        /// </summary>
        public static IEnumerable<KeyValuePair<string, string>> GetDefaultSettings()
        {
            var baseSettings = new List<KeyValuePair<string, string>>
            {
                new KeyValuePair<string, string>(InstrumentTypeSettingKey, LORLEDOR.Core.InstrumentType.ApexZ.ToString()),
                new KeyValuePair<string, string>(DataCollectorInstrumentPointSettingKey, DataCollectorApexZPointKeyValue),
                new KeyValuePair<string, string>(DataCollectorDriverSettingKey, DataCollectorSocketDriverKeyValue),
                new KeyValuePair<string, string>(SlaveAddressSettingKey, DefaultSlaveAddress.ToString()),
                new KeyValuePair<string, string>(RemoteBufferDownloadSettingKey, true.ToString()),
            };
            if (global::Instrumentation.RealTimeServices.ProductionMode)
            {
                baseSettings.Add(new KeyValuePair<string, string>(DataCollectorPortableModeSettingKey, true.ToString()));
            }
            return baseSettings;
        }

        /// <summary>
        /// Makes the growth of inputChannels and the syncing of enabled flags in the two SaveData
        /// overloads happen one at a time.
        /// </summary>
        private readonly object recordLock = new object();

        /// <summary>
        /// Compares the driver configuration with the instrument's stored settings, collects only
        /// the differing keys, and applies them in one ChangeSettings call. The instrument is made
        /// to exist first, because every later step dereferences InstrumentPoint.
        /// </summary>
        public override void CheckForUpdatedSettings()
        {
            // Handle update for missing data fields:
            bool running = this.DriverState == DriverState.Running;
            // This flag only decides whether the log messages are written; the clock update and
            // the status rewrite below run on every call.
            bool updated = false;

            // Setup
            bool.TryParse(DriverConfig.Parameters.get_Param(ParamPortableEnableKey), out this.portableMode);

            // Create new settings
            IList<KeyValuePair<string, string>> settings = new List<KeyValuePair<string, string>>();


            // If the instrument has not been added, add it
            if (this.InstrumentPoint == null || InstrumentControllerService.InstrumentController.FindInstrument(this.InstrumentPoint.Id) == null)
            {
                // Reached when there is no point yet or the controller no longer knows its Id, for
                // example after RemoveInstrument following an invalid location.
                IEnumerable<KeyValuePair<string, string>> defaultSettings = DriverRtApexZ.GetDefaultSettings();
                
                var connections = ConnectionServices.GetIoConnectionsByType(ConnectionType.Websocket);
                // ConnectionID is used as an index into the list of websocket connections, so it
                // must be valid for that list and the entry must be a websocket connection.
                int index = InstrumentContactConfig.ConnectionID;
                IConnectionPoint connectionPoint = (connections[index] as IoConnWebsocket).ConnectionPoint;

                int locationID = InstrumentContactConfig.LocationID;
                // The location is passed as a string together with the default settings, and the
                // returned point replaces the driver's InstrumentPoint.
                InstrumentPoint = InstrumentControllerService.AddInstrument(locationID.ToString(), connectionPoint, defaultSettings);

                // Once the instrument has been added again, the errors left by an earlier rejected
                // location are cleared and the driver status is reported.
                if (invalidLocationOccurred)
                {
                    invalidLocationOccurred = false;
                    m_statusContact.DataCollectionErrorOccurred = false;
                    m_statusContact.MeasurementErrorOccurred = false;
                    m_statusContact.ErrorMessages.Clear();
                    UpdateDriverStatus();
                }
            }

            // Is the location number different?
            if (m_cfgContact.LocationID != InstrumentPoint.Structure.Settings.Location)
            {
                // When the location changes, the instrument is stopped and the driver yields.
                // Start captures Yielding as needInit, so a later successful Start rebuilds the
                // channel inputs.
                settings.Add(new KeyValuePair<string, string>(LocationSettingKey, m_cfgContact.LocationID.ToString()));
                InstrumentPoint.Stop();
                UpdateDriverState(DriverState.Yielding);
            }

            // If the sample time is different
            m_SampleTime = int.Parse(DriverConfig.Parameters.get_Param(ParamSampleTimeKey));
            // int.Parse throws on a non-numeric parameter. The exception leaves this method;
            // inside Start, the general catch turns it into a false result.
            if (m_SampleTime != InstrumentPoint.Structure.Settings.SampleTime)
            {
                settings.Add(new KeyValuePair<string, string>(SampleTimeSettingKey, m_SampleTime.ToString()));
            }

            // If the hold time is different
            this.m_HoldTime = int.Parse(DriverConfig.Parameters.get_Param(ParamHoldTimeExpressKey));
            // The hold time is compared only when the instrument reports one; a null hold time
            // adds nothing.
            if (InstrumentPoint.Structure.Settings.HoldTime != null)
            {
                if (m_HoldTime != InstrumentPoint.Structure.Settings.HoldTime)
                {
                    settings.Add(new KeyValuePair<string, string>(HoldTimeSettingKey, m_HoldTime.ToString()));
                }
            }

            // Delay:
            if (InstrumentPoint.Structure.Settings.InitialDelay != null && InstrumentPoint.Structure.Settings.InitialDelay != 0)
            {
                // Any nonzero initial delay is reset to 0. A null or zero delay adds nothing.
                settings.Add(new KeyValuePair<string, string>(InitialDelaySettingKey, "0"));
            }

            // Cycles:
            if (InstrumentPoint.Structure.Settings.SampleCycles != null && InstrumentPoint.Structure.Settings.SampleCycles != 0)
            {
                // Any nonzero cycle count is reset to 0, so only a changed value produces a
                // settings entry.
                settings.Add(new KeyValuePair<string, string>(SampleCycleSettingKey, "0"));
            }

            // Apply new settings, if needed
            if (settings.Count > 0)
            {
                updated = true;
                try
                {
                    // Task.Wait wraps a failure in an AggregateException, which is why the catch
                    // looks at InnerException and compares its type by name.
                    Task.Factory.StartNew(() => InstrumentPoint.ChangeSettings(settings)).Wait();
                }
                catch (Exception ex)
                {
                    // Custom exception type thrown by lorledor code
                    if (ex.InnerException?.GetType().ToString() == "LORLEDOR.Communication.InvalidLocationException")
                    {
                        // A rejected location removes the instrument from the controller, so the
                        // next CheckForUpdatedSettings call adds it again. It also marks the
                        // contact as stopped with a lost-communications error.
                        this.invalidLocationOccurred = true;
                        this.Log(true, true, ex.InnerException.Message);
                        InstrumentControllerService.InstrumentController.RemoveInstrument(this.InstrumentPoint);
                        DataSetServices.UpdateInstrumentContactStatuses(m_statusContact.ContactID, DataCollectionTypes.Continuous, DataCollectionState.Stopped, Strings.LogRTDriverInstrumentTimeout);
                        this.UpdateInstrumentAlarmStatus();
                        this.m_statusContact.DataCollectionErrorOccurred = true;
                        this.m_statusContact.MeasurementErrorOccurred = false;
                        this.m_statusContact.ErrorMessages.Clear();
                        this.m_statusContact.ErrorMessages.Add(Strings.LogRTDriverLostCommunications);
                        InstrumentDisconnectDetected = true;
                        this.UpdateDriverStatus();
                    }

                    // Every failure from ChangeSettings is logged here, including the
                    // invalid-location case handled above, and the method then continues.
                    DiagnosticServices.Log(ex);
                }
            }

            // Clock:
            UpdateClock();
            if (updated)
            {
                // The clock is updated on every call; the message is logged only when settings
                // changed.
                SafeLog(true, false, Strings.LogDriverRTInstrumentClockUpdated);
            }

            // Update table:
            InitDataStatuses();
            if (updated)
            {
                SafeLog(true, false, Strings.LogDriverRTInitializingInstrument);
            }

            // Finish Setting instrument contact settings
            if (running && this.DriverState == DriverState.Running && updated)
            {
                // The started message appears only when the driver was running both before and
                // after the settings pass and something was changed.
                this.SafeLog(true, false, Strings.LogDriverRTInstrumentStarted);
            }
        }

        /// <summary>
        /// Returns true only when the driver is already running or StartInstrumentOnController
        /// succeeds. It returns false while not initialized, while users-enabled is set, or on any
        /// exception. An invalid location also removes the instrument.
        /// </summary>
        public override bool Start()
        {
            // Captured before CheckForUpdatedSettings runs. A Yielding state that a location
            // change sets during this call therefore does not trigger the channel rebuild until
            // the next Start.
            bool needInit = this.DriverState == DriverState.Yielding;
            bool ret = false;

            // set flag that allows the hardware device to initialize if needed
            try
            {
                // Set before anything can fail, so the hardware device may initialize even when
                // this call returns false.
                this.shouldBeRecording = true;

                // DETECT LOCATION CHANGE WHILE STOPPED, FOR ApexZ instruments only!!!
                if (previouslyStopped)
                {
                    // Is this instrument still present?  Did we swap instruments while stopped?
                    if (InstrumentControllerService.InstrumentController.FindInstrument(this.InstrumentPoint.Id) != null)
                    {
                        // Save the settings to the instrument to force the process
                        this.InstrumentPoint.SaveSettings();
                        // Cleared only when the controller still finds the instrument and its
                        // settings have been saved back to it.
                        previouslyStopped = false; // did on instrument controller
                    }
                }

                // update 
                this.CheckForUpdatedSettings();

                // Determine if the user has enabled the secret user flags on the instrument
                lock (userEnabledTimer)
                {
                    // While the instrument's users-enabled flag is set, the driver stops sampling
                    // and returns false. The timer is started only if it is not running, so an
                    // interval that has already grown keeps growing.
                    if (this.usersEnabled)
                    {
                        if (!this.userEnabledTimer.Enabled)
                        {
                            this.userEnabledTimer.Start();
                        }

                        // diable the driver so only one log message is created
                        var oldInstrCfgContact = DirectCast<ConfigInstrumentContact>(this.m_cfgContact.Clone(), typeof(ConfigInstrumentContact));
                        // Sampling is turned off and the driver yields before the contact is
                        // forced to disabled. previouslyUsersEnabled lets ProcessRealTimeStatus
                        // re-enable the driver once the instrument reports running again.
                        this.m_cfgContact.Sampling = false;
                        this.UpdateDriverState(DriverState.Yielding);
                        InstrumentContactServices.ForceUpdateInstrumentContactsEanable(this.m_cfgContact, false);
                        this.previouslyUsersEnabled = true;

                        return false;
                    }

                    // The interval is left as it is here; only Stop puts it back to 100 ms.
                    this.userEnabledTimer.Stop();
                }

                // Without initialization the driver is marked Stopped and returns false. A running
                // driver returns true. An initialized but stopped driver asks the controller to
                // start the instrument.
                if (!this.initialized)
                {
                    // init required
                    this.UpdateDriverState(DriverState.Stopped);
                    ret = false; //start false
                }
                else if (this.DriverState == DriverState.Running)
                {
                    // init started and is running
                    ret = true; //start true
                }
                else
                {
                    // init is Complete, but we're stopped...
                    ret = this.StartInstrumentOnController();
                }
            }
            catch (InvalidLocationException ex)
            {
                // Handles an InvalidLocationException thrown directly by a call in the try block.
                // It takes the same steps as the handler in CheckForUpdatedSettings and then
                // returns false at once.
                this.invalidLocationOccurred = true;
                this.Log(true, true, ex.Message);
                InstrumentControllerService.InstrumentController.RemoveInstrument(this.InstrumentPoint);
                DataSetServices.UpdateInstrumentContactStatuses(m_statusContact.ContactID, DataCollectionTypes.Continuous,
                    DataCollectionState.Stopped, Strings.LogRTDriverInstrumentTimeout);
                this.UpdateInstrumentAlarmStatus();
                this.m_statusContact.DataCollectionErrorOccurred = true;
                this.m_statusContact.MeasurementErrorOccurred = false;
                this.m_statusContact.ErrorMessages.Clear();
                this.m_statusContact.ErrorMessages.Add(Strings.LogRTDriverLostCommunications);
                InstrumentDisconnectDetected = true;
                this.UpdateDriverStatus();
                return false;
            }
            catch (Exception ex)
            {
                // Any other failure only makes the result false. The code below still runs, and
                // the start timestamp is cleared.
                ret = false;
            }

            // Channel inputs are rebuilt only after a successful start from Yielding. Clearing
            // first means channels the instrument no longer has do not remain in the dictionaries.
            if (ret && needInit)
            {
                this.inputChannels.Clear();
                this.inputCumulativeNormalizedParticleChannels.Clear();
                this.inputDifferentialParticleChannels.Clear();
                this.inputIAQMassConcentrationDataInputSettings.Clear();
                this.inputSummationParticleChannels.Clear();
                this.InitializeChannelInputs();
            }

            // Records when the last successful start happened; a failed start sets it to null.
            this.m_LastUTCStartTimeStamp = ret ? DateTime.UtcNow : (DateTime?)null;
            return ret;
        }
        
        public override void Stop()
        {
            base.Stop();

            // Locks on the timer, like every other place that touches it, so a tick cannot
            // lengthen the interval after the reset below.
            lock (this.userEnabledTimer)
            {
                this.userEnabledTimer.Stop(); // just in case
                // The next users-enabled wait begins with short 100 ms ticks again.
                this.userEnabledTimer.Interval = 100; // reset
            }
        }

        /// <summary>
        ///  Public method for updating just the clock
        /// </summary>
        /// <param name="timeOffset"></param>
        public override bool UpdateClock(string timeOffset = null)
        {
            // Returns false when the offset is not null or empty and does not parse, and when the
            // clock update throws.
            bool rc = false;
            try
            {
                // update hardware if present
                if (string.IsNullOrEmpty(timeOffset))
                {
                    // Without an offset, the instrument point's own clock update is used.
                    rc = this.InstrumentPoint.UpdateClock();
                    return rc;
                }

                // The offset text must parse as a DateTimeOffset; otherwise nothing is sent to the
                // instrument.
                if (DateTimeOffset.TryParse(timeOffset, out DateTimeOffset toDateTime))
                {
                    rc = this.InstrumentPoint.UpdateClock(toDateTime);
                    return rc;
                }
            }
            catch (Exception ex)
            {
                // Failures are written to the log service as errors, and the method then returns
                // false.
                DortaTra.Database.Database.LogServices.Write(LogEntryType.Error,
                    $"There was a problem updating the ApexZ clock:\r\n{ex.Message}", false);
            }

            return rc;
        }

        /// <summary>
        /// Write a stopped status for the enabled data inputs
        /// </summary>
        protected virtual void InitDataStatuses()
        {
            // Does nothing until InitializeChannelInputs has filled the channel dictionaries, so
            // it can be called before initialization.
            if (this.inputChannels.Count == 0)
            {
                return;
            }

            DataSetWriter writer;
            // Every status written in this pass carries this one timestamp.
            var timestamp = DateTime.Now;

            writer = new DataSetWriter();
            writer.InstrumentContactID = m_statusContact.ContactID;
            writer.InstrumentID = m_statusContact.InstrumentID;
            writer.DataCollectionType = DataCollectionTypes.Continuous;
            writer.LocationID = m_cfgContact.LocationID;

            // Each CopySettingsTo points the writer at a data set, and the WriteStatus after it
            // marks that data set as Stopped.
            this.sampleTimeInputSettings?.CopySettingsTo(writer);

            writer.WriteStatus(DataCollectionState.Stopped, timestamp);

            this.inputSampleVolume?.CopySettingsTo(writer);
            writer.WriteStatus(DataCollectionState.Stopped, timestamp);

            foreach (var kvp in this.inputChannels)
            {
                var key = kvp.Key;
                // Only enabled channels get statuses, so disabled channels fall under the reset
                // below.
                if (this.inputChannels[key].Enabled)
                {
                    this.inputChannels[key].CopySettingsTo(writer);
                    writer.WriteStatus(DataCollectionState.Stopped, timestamp);

                    // For a particle channel, statuses go to all four derived data sets. Each one
                    // must have an entry under the same key.
                    if (this.inputChannels[key].DataType.IsParticle())
                    {
                        this.inputCumulativeNormalizedParticleChannels[key].CopySettingsTo(writer);
                        writer.WriteStatus(DataCollectionState.Stopped, timestamp);

                        this.inputDifferentialParticleChannels[key].CopySettingsTo(writer);
                        writer.WriteStatus(DataCollectionState.Stopped, timestamp);

                        this.inputIAQMassConcentrationDataInputSettings[key].CopySettingsTo(writer);
                        writer.WriteStatus(DataCollectionState.Stopped, timestamp);

                        this.inputSummationParticleChannels[key].CopySettingsTo(writer);
                        writer.WriteStatus(DataCollectionState.Stopped, timestamp);
                    }
                }
            }

            // Statuses of this contact's data sets that this pass did not write to are reset,
            // using the writer's list of data sets it wrote to.
            DataSetServices.ResetInstrumentContactStatusesNotIn(m_cfgContact.ContactID, writer.DataSetsLastWrittenTo);

            // The alarm status is computed from the current data after all statuses have been
            // written.
            this.UpdateInstrumentAlarmStatus(DataSetServices.CurrentData);
        }


        /// <summary>
        /// Returns the ApexZ's serial number as an integer in order to get the instrument information from the database
        /// </summary>
        /// <returns>The ApexZ's serial number as an integer.</returns>
        public override int GetInstrumentId()
        {
            // Convert.ToUInt32 fails on values outside the unsigned range. The unchecked cast then
            // turns serial numbers above int.MaxValue negative; for example 4294967295 becomes -1.
            return (int)Convert.ToUInt32(InstrumentPoint.Structure.Settings.SerialNumber);
        }

        /// <summary>
        /// Initialize the instrument settings and configuration
        /// </summary>
        /// <returns>TRUE=successful</returns>
        protected override bool Initialize()
        {
            // Returns false while users-enabled is set or when base initialization fails.
            // Otherwise it builds the channel inputs and statuses and starts the buffer download.
            bool flag;

            // Same check as in Start: the timer keeps reporting until the flag clears. The driver
            // state is left unchanged here.
            lock (userEnabledTimer)
            {
                if (this.usersEnabled)
                {
                    if (!this.userEnabledTimer.Enabled)
                    {
                        this.userEnabledTimer.Start();
                    }

                    return false;
                }

                this.userEnabledTimer.Stop();
            }

            // update attributes based on settings
            float flRate;

            // Flow Rate + Unit
            if (!string.IsNullOrEmpty(InstrumentPoint.Structure.Settings.FlowRate))
            {
                // The flow rate text is expected to be a number and a unit separated by one space,
                // such as "1.0 CFM". Any other shape leaves the current rate and unit unchanged.
                string[] flowParsed = InstrumentPoint.Structure.Settings.FlowRate.Split(' ');

                if (flowParsed.Length == 2)
                {
                    // The rate is replaced only when it parses and differs from the current one by
                    // more than 0.001.
                    if (float.TryParse(flowParsed[0], out flRate) && System.Math.Abs(m_fFlowRate - flRate) > 0.001)
                    {
                        m_fFlowRate = flRate;
                    }

                    // The unit is taken from the second part even when the number fails to parse.
                    var unit = new Units(flowParsed[1]);
                    if (!m_flowUnits.Equals(unit))
                    {
                        m_flowUnits = unit;
                    }
                }
            }

            // Firmware version
            if (!string.IsNullOrEmpty(InstrumentPoint.Structure.Settings.FirmwareVersion))
            {
                // An empty firmware version keeps the previous value.
                m_siFirmwareVersion = InstrumentPoint.Structure.Settings.FirmwareVersion;
            }

            // Cal Due Date
            m_calDueDate = InstrumentPoint.Structure.Settings.CalibrationDueDate?.Date.ToShortDateString() ??
                           DortaTra.Core.Strings.CalDueDateNotSet;

            // run the base init
            flag = base.Initialize();
            // The channel inputs are built before the statuses. InitDataStatuses returns early
            // while inputChannels is empty.
            if (flag)
            {
                this.InitializeChannelInputs();
                this.InitDataStatuses();

                // determine start date
                DateTime start, end;
                // The download window is read under the same lock that protects the last
                // downloaded time.
                lock (this.bufferDownloadDatetimeLock)
                {
                    // The window runs from the last downloaded record up to EndDateTimeStamp.
                    start = this.lastDownloadedRecordDateTime;
                    end = EndDateTimeStamp;

                    // artificially set this out 5 seconds, so that we don't immediately start downloading this data during
                    // normal collection
                    this.m_LastRTDataRecordSaved = System.DateTime.Now.AddSeconds(DriverRtApexZ.LatencyToleranceSeconds);
                }

                // asynchronously download the data buffer, if needed
                StartDataBufferDownload(start, end);
            }

            return flag;
        }

        /// <summary>
        /// Hook to create the thread to download an apex or edge data buffer, called from init
        /// </summary>
        /// <param name="start">the time that the edge was last downloaded</param>
        /// <param name="end"></param>
        protected override void StartDataBufferDownload(DateTime start, DateTime end)
        {
            // Nothing is downloaded unless buffer download is enabled on the contact
            // configuration.
            if (!this.m_cfgContact.DataBufferDownloadEnabled)
            {
                return;
            }

            // One second is added so the record at the last downloaded time is not fetched again.
            // A last download at 10:00:00 asks for records from 10:00:01.
            DateTime startDate = start.AddSeconds(1);
            DateTime endDate = end;

            // Only the instrument point type that supports historic data can be downloaded from;
            // any other point returns here.
            LORLEDOR.Instrument.Class.ApexZPoint.ApexZPoint apexZPoint = this.InstrumentPoint as LORLEDOR.Instrument.Class.ApexZPoint.ApexZPoint;
            if (apexZPoint == null)
            {
                return;
            }

            Dictionary<string, object> stats = apexZPoint.GetDataBufferStats();

            // get total missing data smartly
            int missingCount = apexZPoint.GetHistoricDataCount(startDate, endDate);

            // Stays -1 when the statistics have no buffer count entry, and in that case the
            // download still goes ahead.
            int total = -1;
            KeyValuePair<string, object> bufferCount = stats.FirstOrDefault(kvp => kvp.Key == "Buffer Count");
            // FirstOrDefault returns a default pair when the key is missing, so comparing against
            // a default pair detects that case. The value is cast to int, so it must be a boxed
            // int.
            if (!bufferCount.Equals(new KeyValuePair<string, object>()))
            {
                total = (int)bufferCount.Value;
                SafeLog(true, false, string.Format(Strings.LogBufferDLRecordCount, total));
                SafeLog(true, false, $"Found {missingCount} missing record(s).");
            }

            // Only an explicit count of zero stops the download.
            if (total == 0)
            {
                return;
            }

            // The instrument configuration supplies the InstrumentID that downloaded data sets are
            // written under.
            ConfigInstrument cfgInstrument = InstrumentServices.Items.GetItemById(m_statusContact.InstrumentID);
            if (cfgInstrument == null)
            {
                return;
            }

            lock (this.dataSetWriter)
            {
                // The writer is switched to downloaded data under its lock, so a SaveData call
                // cannot write between these settings. The list of data sets written to starts
                // empty.
                this.dataSetWriter.DataSetsLastWrittenTo.Clear();
                this.dataSetWriter.DataCollectionType = DataCollectionTypes.Downloaded;
                this.dataSetWriter.InstrumentID = cfgInstrument.InstrumentID;
                this.dataSetWriter.InstrumentChannel = 0;
                this.dataSetWriter.AggregateType = AggregateFunctionTypes.None;
                this.dataSetWriter.VirtualFlag = false;
            }

            // The async lambda is started and not awaited, so this method returns while pages are
            // still being fetched and queued.
            Task.Factory.StartNew(async () =>
            {
                {
                    DateTime startedDownload = DateTime.Now;

                    // Pages are the missing count divided by the page size, rounded up. 250
                    // missing records give 3 pages; a count of 0 or below still requests 1 page.
                    int numGroups = missingCount < 1 ? 1 : (int)System.Math.Ceiling(missingCount / (double)bufferPageSize);

                    int processedRecords = 0;
                    int overLimitRecords = 0;

                    List<Task<List<IDeviceRecord>>> dataDownloads = new List<Task<List<IDeviceRecord>>>();

                    // Pages are numbered from 1. The loop value is copied into page so each
                    // closure keeps its own page number instead of sharing the loop variable.
                    for (int count = 1; count <= numGroups; count++)
                    {
                        int page = count;
                        dataDownloads.Add(new Task<List<IDeviceRecord>>(() => apexZPoint.GetHistoricData(page, DriverRtApexZ.bufferPageSize, startDate, endDate)));
                    }

                    Task<List<IDeviceRecord>> lastTask = dataDownloads.Last();

                    // The tasks are created unstarted and each one is started and awaited in turn.
                    // Pages are therefore fetched one at a time, in page order.
                    foreach (Task<List<IDeviceRecord>> task in dataDownloads)
                    {
                        task.Start();
                        List<IDeviceRecord> group = await task;

                        // Only records from the final page get the final flag. If that page comes
                        // back empty, nothing is queued for it.
                        bool lastGroup = task.Equals(lastTask);

                        if (group.Count > 0)
                        {

                            // The start message is logged only for the first page that returns
                            // records.
                            if (processedRecords == 0)
                            {
                                this.SafeLog(false, false,
                                    $"Downloading {missingCount} data records from data buffer, starting at index {missingCount - 1}...");
                            }

                            // Counts records whose location differs from the configured one. The
                            // worker skips them and the completion message subtracts them.
                            int overLimit = group.Count(rc => rc.Location != m_cfgContact.LocationID);
                            // The running totals include this page. Pages of 100, 100 and 50
                            // records pass totals of 100, 200 and 250.
                            this.BulkSaveRecords(group, processedRecords, missingCount, startedDownload, processedRecords + group.Count, overLimitRecords + overLimit, lastGroup);

                            processedRecords += group.Count;
                            overLimitRecords += overLimit;
                        }
                    }
                }
            });
        }

        /// <summary>
        /// Each tick while users-enabled blocks starting lengthens the interval, turns remote mode
        /// off, and marks the contact with a single "Users Enabled" error.
        /// </summary>
        private void UserEnabledTimer_Elapsed(object sender, ElapsedEventArgs e)
        {
            lock (this.userEnabledTimer)
            {
                // The interval grows only while the timer is running and below the cap; see
                // userEnabledTimerMax for the sequence.
                if (this.userEnabledTimer.Enabled && this.userEnabledTimer.Interval < this.userEnabledTimerMax)
                {
                    this.userEnabledTimer.Interval += this.userEnabledTimerIntervalIncrease;
                }
            }

            // Called outside the timer lock, so a Stop in progress does not wait on this call.
            this.SetRemoteMode(false);

             this.m_statusContact.DataCollectionErrorOccurred = true;
             this.m_statusContact.ErrorMessages.Clear();
             this.m_statusContact.ErrorMessages.Add( "Users Enabled" );
             this.SafeLog(true, true, "Users Enabled" );
        }

        /// <summary>
        /// Set in Start while users-enabled blocks it, and cleared by ProcessRealTimeStatus after
        /// it re-enables the driver.
        /// </summary>
        private bool previouslyUsersEnabled = false;

        #endregion

        /// <summary>
        /// Queue the downloaded records for the buffer worker, which writes them to the database.
        /// Each page is loaded in from the instrument, and then written off to the database.
        /// This allows for great scalability and prevents memory from becoming exhausted.
        /// </summary>
        /// <param name="records">records downloaded from the instrument.</param>
        /// <param name="processedRecords">downloaded records</param>
        /// <param name="totalRecords"></param>
        /// <param name="startedDownload">date and time download started</param>
        /// <param name="totalCount">total downloaded records</param>
        /// <param name="failedRecords">number of data records that failed</param>
        /// <param name="lastGroup"></param>
        private void BulkSaveRecords(List<IDeviceRecord> records, int processedRecords, int totalRecords,
            DateTime startedDownload, int totalCount, int failedRecords, bool lastGroup = false)
        {
            // Counting from 1 lets index equal Count on the last record of the list, which is
            // where the final flag is set.
            for (int index = 1; index <= records.Count; index++)
            {
                // The configured location is captured when the record is queued. The worker
                // compares against this value, not the configuration at the time the record is
                // saved.
                bufferQueue.Enqueue(new Tuple<IDeviceRecord, int, DriverRtApexZ , bool, DateTime, KeyValuePair<int , int >>(records[index - 1], m_cfgContact.LocationID, this, (lastGroup && index == records.Count), startedDownload, new KeyValuePair<int, int>(totalCount, failedRecords )));
            }
            // Starting under the same lock the worker holds while it finds the queue empty and
            // stops means records enqueued after that stop restart the timer.
            lock(bufferWorker)
            {
                if (bufferWorker.Enabled)
                {
                    return;
                }
                bufferWorker.Start();
            }
        }

        /// <summary>
        /// Handles one queued record per tick. A record whose location does not match is logged and
        /// skipped; any other record is saved and logged. The final record triggers a flush or a
        /// completion message.
        /// </summary>
        private static void BufferWorker_Elapsed(object sender, ElapsedEventArgs e)
        {
            Tuple<IDeviceRecord, int, DriverRtApexZ, bool, DateTime, KeyValuePair<int, int>> item;
            // Dequeuing and stopping happen under one lock, so BulkSaveRecords cannot see the
            // timer as running just as it stops with records still waiting.
            lock (bufferWorker)
            {
                if (!bufferQueue.TryDequeue(out item))
                {
                    bufferWorker.Stop();
                    return;
                }
            }

            try
            {
                // A record whose location differs from the location captured at queue time is not
                // saved. If it is the final record, the writer's buffer is still flushed.
                if (item.Item1.Location != item.Item2)
                {
                    item.Item3.SafeLog(false, false, string.Format(Strings.LogBufferDLLocationMismatch, item.Item1.Location, item.Item2));
                    if (item.Item4)
                    {
                        item.Item3.SaveCurrentDataPoints();
                    }
                }
                else
                {
                    // The final flag is passed through so SaveData flushes the group writer after
                    // this record.
                    item.Item3.SaveData(item.Item1, item.Item4);

                    //  Write progress to the log too
                    string timeStamp = item.Item1?.TimeStamp?.DateTime.ToString("d") + item.Item1?.TimeStamp?.DateTime.ToString(" HH:mm:ss");
                    // Progress is reported through the log queue with the record's date and time.
                    item.Item3.SafeLog(false, false, string.Format(Strings.LogBufferDLRecordedDataNoIndex, timeStamp));
                }

                // The completion message reports the records whose location matched, which is Key
                // minus Value. With 250 queued and 10 mismatched it reports 240, together with the
                // time since the download started.
                if (item.Item4)
                {
                    TimeSpan duration = DateTime.Now - item.Item5;
                    item.Item3.SafeLog(true, false, string.Format(Strings.LogBufferDLComplete, item.Item6.Key - item.Item6.Value, duration));
                }
            }
            catch (Exception ex)
            {
                var msg = ex.Message;
            }
        }

        /// <summary>
        /// Puts log messages on logQueue, so timer and download threads do not log directly. The
        /// save and error flags are passed through unchanged.
        /// </summary>
        private void SafeLog(bool save, bool error, string logMessage)
        {
            logQueue.Enqueue(new ValueTuple<bool, bool, string>(save, error, logMessage));
        }

    #region protected & private

        /// <summary>
        /// Writes one downloaded record through the group writer. It returns false only for a
        /// location outside 1 to 999, and returns true when the record was written or already
        /// present at its timestamp.
        /// </summary>
        private bool SaveData(IDeviceRecord record, bool last = false)
        {
            double dTotalFlowVolume;
            int sum;
            int iCount;

            double   dCN;         // aka cNorm
            double   dFlowRate;   
            double   dValue;
            DateTime timestamp;

            Status status;
            Dictionary<int, string> channelsDataDictionary;

            lock (this.dataSetWriter)
            {
                // Every 101st call resets the counter and forces a flush. Calls 1 to 100 flush
                // only when the caller passes last.
                this.writeCount++;
                if(this.writeCount > bufferPageSize)
                {
                    this.writeCount = 0;
                    last = true;
                }
                sum = 0;
                // The writer's location is set before the range check, so the rejected path below
                // still leaves it on the record's location.
                this.dataSetWriter.LocationID = record.Location;
                // Only locations 1 through 999 are accepted. A record outside that range is logged
                // as an error and dropped, and the buffer is still flushed if this was the last
                // write.
                if (record.Location < 1 || record.Location > 999)
                {
                    string logMessage = $"Failed to save data record into database.\nUnknown location number : Location number: {record.Location}, recorded at: {record.TimeStamp.Value.DateTime}";
                    SafeLog(false, true, logMessage);
                    if (last)
                    {
                        this.dataSetWriter.InsertCurrentBuffer();
                    }
                    return false;
                }
                // DateTime drops the offset and keeps the clock time as recorded.
                timestamp = record.TimeStamp.Value.DateTime;
                this.dataSetWriter.DataType = DataTypes.SampleTime;
                this.dataSetWriter.Units = this.sampleTimeInputSettings.Units;
                // An existing sample time data point at this timestamp means the record was
                // already stored. The record is skipped but counts as saved.
                if (this.dataSetWriter.HasDataPoint(timestamp))
                {
                    if (last)
                    {
                        this.dataSetWriter.InsertCurrentBuffer();
                    }
                    return true;
                }
                // One status, derived from the record's fault keys, is stamped on every data point
                // of this record.
                status = DetermineStatus(record.InstrumentStatus);
                if (record.SampleTime != null)
                {
                    var dp = new DataPoint((double)record.SampleTime, timestamp, status);
                    this.dataSetWriter.WriteDataPoint(dp, last);
                }
                dTotalFlowVolume = 0.0;
                // Volume is the sample time taken from the record's instrument settings, converted
                // to minutes, times the flow rate in cubic feet per minute. For example, 60
                // seconds at 1 CFM gives 1.0 cubic foot.
                if (this.m_fFlowRate > float.Epsilon)
                {
                    dCN = DortaTra.Database.DataSets.UnitServices.Convert((double)record.InstrumentSettings.SampleTime.Value, this.sampleTimeInputSettings.Units, UnitTypes.Minutes);
                    // When the flow is exactly 28.316 LPM, the factor is fixed at 1.0 instead of
                    // being converted.
                    dFlowRate = this.m_flowUnits.Equals(new Units("LPM")) && System.Math.Abs(this.m_fFlowRate - 28.316) < 0.0001 ? 1.0 : DortaTra.Database.DataSets.UnitServices.Convert(this.m_fFlowRate, this.m_flowUnits, UnitTypes.CubicFeetPerMinute);
                    dTotalFlowVolume = dCN * dFlowRate;
                    // The sample volume data set is written only when a flow rate is set, and it
                    // never triggers a flush.
                    this.inputSampleVolume.CopySettingsTo(this.dataSetWriter);
                    this.dataSetWriter.LocationID = record.Location;
                    var dp = new DataPoint(dTotalFlowVolume, timestamp, status);
                    this.dataSetWriter.WriteDataPoint(dp, false);
                }
                // Channel Ids must be unique; Dictionary.Add throws on a repeated Id.
                channelsDataDictionary = new Dictionary<int, string>();
                foreach (IChannelRecord item in record.Channels)
                {
                    channelsDataDictionary.Add(item.Id, item.Value);
                }
                lock (this.recordLock)
                {
                    // When the record has more channels than are known, each channel whose label
                    // does not match an existing data type is added. The key is its Id minus one.
                    // Only inputChannels grows; the derived particle dictionaries do not.
                    if (channelsDataDictionary.Count > this.inputChannels.Count)
                    {
                        List<IChannelRecord> useValues = new List<IChannelRecord>();
                        foreach (IChannelRecord channel in record.Channels)
                        {
                            DataType tempDataType = new DataType(channel.Settings.Label);
                            KeyValuePair<int, InstrumentDataInputSettings> keyValuePair = this.inputChannels.FirstOrDefault(ic => ic.Value.DataType.Equals(tempDataType));
                            // FirstOrDefault returns a default pair when no entry matches, so
                            // equality with the default pair means the label is new.
                            if (keyValuePair.Equals(new KeyValuePair<int, InstrumentDataInputSettings>()))
                            {
                                useValues.Add(channel);
                            }
                        }
                        foreach (IChannelRecord val in useValues)
                        {
                            int keyInc = val.Id - 1;
                            InstrumentDataInputSettings newInputs = new InstrumentDataInputSettings
                            {
                                Enabled = val.Settings.Enabled,
                                LocationID = record.Location,
                                AggregateType = AggregateFunctionTypes.None,
                                VirtualFlag = false,
                                DataType = new DataType(val.Settings.Label),
                                Units = new Units(val.Settings.Units),
                            };

                            this.inputChannels[keyInc] = newInputs;
                        }
                    }
                    // Enabled flags come from the record, applied to all five dictionaries. The
                    // loop treats keys 0 to n minus 1 as the particle channels and
                    // record.Channels[i] as the matching channel, so particle channels must occupy
                    // the lowest keys in list order.
                    int particleCount = this.inputChannels.Count(x => x.Value.DataType.IsParticle());
                    if (particleCount <= record.Channels.Count)
                    {
                        for (int i = 0; i < particleCount; i++)
                        {
                            this.inputChannels[i].Enabled = record.Channels[i].Settings.Enabled;
                            this.inputCumulativeNormalizedParticleChannels[i].Enabled = record.Channels[i].Settings.Enabled;
                            this.inputDifferentialParticleChannels[i].Enabled = record.Channels[i].Settings.Enabled;
                            this.inputIAQMassConcentrationDataInputSettings[i].Enabled = record.Channels[i].Settings.Enabled;
                            this.inputSummationParticleChannels[i].Enabled = record.Channels[i].Settings.Enabled;
                        }
                    }
                    // Holds the count and key of the previous counted channel, so each channel's
                    // differential can be written once the next count is known.
                    int prevParticleCount = -1;
                    int prevKey = -1;
                    // Channels whose units equal "#" are treated as counts and get the derived
                    // values; all other channels are written as plain doubles.
                    Units particleCountUnits = new Units("#");
                    foreach (KeyValuePair<int, string> kvp in channelsDataDictionary)
                    {
                        int keyInc = kvp.Key - 1;
                        this.inputChannels[keyInc].CopySettingsTo(this.dataSetWriter);
                        this.dataSetWriter.LocationID = record.Location;
                        // Disabled channels write nothing and do not take part in differentials.
                        if (!this.inputChannels[keyInc].Enabled)
                        {
                            continue;
                        }

                        if (!this.inputChannels[keyInc].Units.Equals(particleCountUnits))
                        {
                            double.TryParse(kvp.Value, out dValue);
                            this.dataSetWriter.WriteDataPoint(new DataPoint(dValue, timestamp, status), last);
                            continue;
                        }

                        // A count that does not parse is written as 0.
                        int.TryParse(kvp.Value, out iCount);
                        this.dataSetWriter.WriteDataPoint(new DataPoint(iCount, timestamp, status), last);

                        // differential count of the previous particle channel
                        if (prevParticleCount > -1)
                        {
                            // The previous channel's differential is its count minus this count.
                            // With cumulative counts of 1000 and 400, the previous channel gets
                            // 600.
                            this.inputDifferentialParticleChannels[prevKey].CopySettingsTo(this.dataSetWriter);
                            this.dataSetWriter.LocationID = record.Location;
                            this.dataSetWriter.WriteDataPoint(new DataPoint(prevParticleCount - iCount, timestamp, status), false);
                        }
                        prevParticleCount = iCount;
                        prevKey = keyInc;

                        // When Add reports that the summation is complete, the accumulated sum is
                        // written to this channel's summation data set. sum is then reset for the
                        // next channel.
                        if (this.summationObj != null && this.summationObj.Add(keyInc, iCount, dTotalFlowVolume, timestamp, ref sum))
                        {
                            this.inputSummationParticleChannels[keyInc].CopySettingsTo(this.dataSetWriter);
                            this.dataSetWriter.LocationID = record.Location;
                            this.dataSetWriter.WriteDataPoint(new DataPoint(sum, timestamp, status), false);
                            sum = 0;
                        }

                        this.inputCumulativeNormalizedParticleChannels[keyInc].CopySettingsTo(this.dataSetWriter);
                        this.dataSetWriter.LocationID = record.Location;
                        // Normalized and mass values need a positive volume. Without a flow rate
                        // only the raw, differential and summation values are written.
                        if (dTotalFlowVolume > double.Epsilon)
                        {
                            // Normalized concentration is count divided by volume: 400 counts in
                            // 1.0 cubic foot gives 400 per cubic foot.
                            dCN = iCount / dTotalFlowVolume;
                            this.dataSetWriter.WriteDataPoint(new DataPoint(dCN, timestamp, status), false);
                            // Mass concentration is skipped when the product name equals the
                            // checked literal.
                            if (!this.m_sProductName.Equals("LPC"))
                            {
                                int nextCount = 0;
                                string nextValue;
                                // The next channel's count is subtracted only when it exists, is
                                // known and is a particle type; otherwise nextCount stays 0.
                                if (channelsDataDictionary.TryGetValue(kvp.Key + 1, out nextValue) && this.inputChannels.ContainsKey(keyInc + 1) && this.inputChannels[keyInc + 1].DataType.IsParticle())
                                {
                                    int.TryParse(nextValue, out nextCount);
                                }
                                // The unit conversion starts from the writer's current units.
                                // These are the normalized data set's units, because they were
                                // copied just above.
                                double perCubicMeter = DortaTra.Database.DataSets.UnitServices.Convert((iCount - nextCount) / dTotalFlowVolume, this.dataSetWriter.Units, UnitTypes.ParticlesPerCubicMeter);
                                // The per-channel mass factor from InitializeChannelInputs times
                                // the particles per cubic meter gives the mass concentration.
                                double mass = this.particleMass[keyInc] * perCubicMeter;
                                this.inputIAQMassConcentrationDataInputSettings[keyInc].CopySettingsTo(this.dataSetWriter);
                                this.dataSetWriter.LocationID = record.Location;
                                this.dataSetWriter.WriteDataPoint(new DataPoint(mass, timestamp, status), false);
                            }
                        }
                    }

                    // the last particle channel's differential count is its own count
                    if (prevParticleCount > -1)
                    {
                        // The last counted channel has no next count, so its differential is its
                        // own count.
                        this.inputDifferentialParticleChannels[prevKey].CopySettingsTo(this.dataSetWriter);
                        this.dataSetWriter.LocationID = record.Location;
                        this.dataSetWriter.WriteDataPoint(new DataPoint(prevParticleCount, timestamp, status), false);
                    }
                }

                return true;
            }
        }

        /// <summary>
        /// Flushes whatever the group writer has buffered; the worker calls this when the final
        /// queued record is not saved.
        /// </summary>
        private void SaveCurrentDataPoints()
        {
            lock (this.dataSetWriter)
            {
                DataSetGroupWriter writer = this.dataSetWriter;
                if (writer == null)
                {
                    return; // nothing to do
                }
                writer.InsertCurrentBuffer();
            }
        }

        /// <summary>
        /// The base processing runs first, then the local status dictionary is refreshed, and then
        /// the driver state and error flags are updated from the same status.
        /// </summary>
        protected override void ProcessStatus(IDeviceStatus status)
        {
            base.ProcessStatus(status);
            this.UpdateStatus(status);

            this.ProcessRealTimeStatus(status);
        }

        /// <summary>
        /// Real-time path: writes sample time, volume, raw, differential, summation, normalized and
        /// mass values for one reading. It returns false when configuration is missing, when a
        /// point already exists at the timestamp, or on any exception.
        /// </summary>
        protected override bool SaveData(IDictionary<int, string> channelDataDictionary, IDeviceStatus deviceStatus,
            ref DataSetWriter writer, ref bool stopBufferDownload, ref DateTime timestamp, IList<bool> enabledChannels)
        {
            int iSum = 0;
            // Returns false before the status dictionary is refreshed when either contact object
            // is missing.
            if (this.m_cfgContact == null || this.m_statusContact == null)
            {
                return false;
            }
            
            // The status dictionary is refreshed even when the lookups below later make the method
            // return false.
            this.UpdateStatus(deviceStatus);

            try
            {
                var cfgInstrument = DortaTra.Database.Instrumentation.Devices.InstrumentServices.Items.GetItemById(this.m_statusContact.InstrumentID);
                if (cfgInstrument == null)
                {
                    return false;
                }
                // The writer's current location must resolve to a configured location.
                var cfgLocation = DortaTra.Database.Locations.LocationServices.Items[writer.LocationID];
                if (cfgLocation == null)
                {
                    return false;
                }
                int locationId = writer.LocationID;
                writer.DataType = DortaTra.DataStructures.DataSets.DataTypes.SampleTime;
                writer.Units = DortaTra.DataStructures.DataSets.UnitTypes.Seconds;
                writer.DataCollectionType = DortaTra.DataStructures.DataSets.DataCollectionTypes.Continuous;
                // A sample time point that already exists at this timestamp sets
                // stopBufferDownload, logs the duplicate and rejects the reading.
                if (writer.HasDataPoint(timestamp))
                {
                    stopBufferDownload = true;

                    this.Log(false, false, string.Format(DortaTra.Core.Strings.RTDuplicateDataPoint, timestamp));

                    return false;
                }
                // Summation settings are re-read from the properties on every reading, so property
                // changes take effect without re-initializing.
                if (this.summationObj != null)
                {
                    // Set or reset the setting for summation method, 1 minute or Rolling 5 minutes
                    this.summationObj.SumType = PropertyManager.Get("summation_method_rolling", true) ? DortaTra.Database.Summation.SummationType.Rolling : DortaTra.Database.Summation.SummationType.Block;
                    // Set or reset the volume to check for summation
                    this.summationObj.VolumeToCheck = PropertyManager.Get("summation_volume", 1.0);
                    // Set or reset the unit to check summation volume with
                    int sumVolUnit = PropertyManager.Get("summation_volume_unit", 14);
                    this.summationObj.VolumeToCheckUnit = new Units(DortaTra.Database.DataSets.UnitServices.TypeIDToTypeString((UnitTypeID)sumVolUnit));
                }
                var status = this.DetermineStatus(deviceStatus);
                // The sample time written is the configured m_SampleTime, not a value reported by
                // the device.
                var dataPoint = new DataPoint(this.m_SampleTime, timestamp, status);
                writer.WriteDataPoint(dataPoint);
                double dTotalFlowVolume = 0.0;
                double dFlowVolume = 0.0;

                // To keep track of volume per data point
                if (cfgInstrument.FlowRate > float.Epsilon)
                {
                    // Volume uses the configured sample time and the flow rate from the instrument
                    // configuration. For example, 60 seconds at 1 CFM gives 1.0 cubic foot.
                    var dCN = DortaTra.Database.DataSets.UnitServices.Convert(this.m_SampleTime, UnitTypes.Seconds, UnitTypes.Minutes);
                    // Same fixed factor of 1.0 for exactly 28.316 LPM as in the download path.
                    var dFlowRate = cfgInstrument.FlowRateUnits.Equals(new Units("LPM")) && System.Math.Abs(cfgInstrument.FlowRate - 28.316) < 0.0001 ? 1 : DortaTra.Database.DataSets.UnitServices.Convert(cfgInstrument.FlowRate, cfgInstrument.FlowRateUnits, UnitTypes.CubicFeetPerMinute);

                    dTotalFlowVolume = dCN * dFlowRate; 
                    this.inputSampleVolume.CopySettingsTo(writer);
                    writer.LocationID = locationId;
                    dataPoint = new DataPoint(dTotalFlowVolume, timestamp, status);
                    writer.WriteDataPoint(dataPoint);
                    // The cubic-foot volume is converted to cubic meters for the mass calculation,
                    // where 1 cubic foot is about 0.0283.
                    dFlowVolume = DortaTra.Database.DataSets.UnitServices.Convert(dTotalFlowVolume, UnitTypes.CubicFeetPerMinute, UnitTypes.CubicMetersPerMinute);
                }

                // Input Particles
                lock (this.recordLock)
                {
                    // Labels for new channels are taken from lastRecord rather than from
                    // channelDataDictionary. A new channel is added under its Id minus one.
                    if (channelDataDictionary.Count > this.inputChannels.Count)
                    {
                        var useValues = new List<IChannelRecord>();
                        foreach (var channel in lastRecord.Channels)
                        {
                            var tempDataType = new DataType(channel.Settings.Label);
                            var tempDictionary = this.inputChannels.FirstOrDefault(ic => ic.Value.DataType.Equals(tempDataType));
                            // An entry that already carries this data type is skipped.
                            if (!tempDictionary.Equals(new KeyValuePair<int, InstrumentDataInputSettings>()))
                            {
                                continue;
                            }

                            useValues.Add(channel);
                        }

                        foreach (var val in useValues)
                        {
                            int keyInc = val.Id - 1;
                            var newInputs = new InstrumentDataInputSettings
                            {
                                Enabled = val.Settings.Enabled,
                                LocationID = lastRecord.Location,
                                AggregateType = AggregateFunctionTypes.None,
                                VirtualFlag = false,
                                DataType = new DataType(val.Settings.Label),
                                Units = new Units(val.Settings.Units),
                            };

                            this.inputChannels[keyInc] = newInputs;
                        }
                    }

                    int particleCount = this.inputChannels.Count(x => x.Value.DataType.IsParticle());
                    // Enabled flags come from enabledChannels by position and are applied to all
                    // five dictionaries for keys 0 to n minus 1.
                    if (particleCount <= enabledChannels.Count)
                    {
                        for (int i = 0; i < particleCount; i++)
                        {
                            this.inputChannels[i].Enabled = enabledChannels[i];
                            this.inputCumulativeNormalizedParticleChannels[i].Enabled = enabledChannels[i];
                            this.inputDifferentialParticleChannels[i].Enabled = enabledChannels[i];
                            this.inputIAQMassConcentrationDataInputSettings[i].Enabled = enabledChannels[i];
                            this.inputSummationParticleChannels[i].Enabled = enabledChannels[i];
                        }
                    }

                    // Units of "#" mark the channels that get normalized and mass values below.
                    var particlesPerCubicMeters = new Units("#");

                    foreach (var kvp in channelDataDictionary)
                    {
                        // These values are reset for each channel, so a missing next channel
                        // leaves them at zero.
                        double nextParticleSize = 0.0;
                        double nextParticleValue = 0.0;
                        double dParticle = 0.0;

                        var keyInc = kvp.Key - 1;
                        this.inputChannels[keyInc].CopySettingsTo(writer);
                        writer.LocationID = locationId;

                        // only add data if the channel is enabled
                        if (!this.inputChannels[keyInc].Enabled)
                        {
                            continue;
                        }

                        double dValue;
                        double.TryParse(kvp.Value, out dValue);
                        dataPoint = new DataPoint(dValue, timestamp, status);
                        writer.WriteDataPoint(dataPoint);

                        // A channel has no next channel when its key is the last index of the
                        // dictionary, or when the following channel is not a particle type. With 6
                        // channels, key 5 is the last. This test assumes the keys run without gaps
                        // from 0.
                        if (keyInc == (channelDataDictionary.Count - 1) || !this.inputChannels[keyInc + 1].DataType.IsParticle())
                        {
                            nextParticleValue = 0.0;
                            nextParticleSize = 0.0;
                        }
                        else
                        {
                            // A next value that does not parse throws, and the catch then rejects
                            // the whole reading.
                            nextParticleValue = double.Parse(channelDataDictionary[kvp.Key + 1]);
                            nextParticleSize = this.inputChannels[keyInc + 1].DataType.ToParticleSize();
                        }

                        // Non-particle channels end after their raw value is written.
                        if (!this.inputChannels[keyInc].DataType.IsParticle())
                        {
                            continue;
                        }

                        this.inputDifferentialParticleChannels[keyInc].CopySettingsTo(writer);
                        writer.LocationID = locationId;

                        // Differential is this channel's value minus the next particle channel's
                        // value, for example 1000 − 400 = 600. For the last particle channel it
                        // equals its own value.
                        dParticle = dValue - nextParticleValue;

                        dataPoint = new DataPoint(dParticle, timestamp, status);
                        writer.WriteDataPoint(dataPoint);

                        // Summation runs only for continuous collection. The value is truncated to
                        // an integer count before it is added.
                        if (writer.DataCollectionType.Equals(DataCollectionTypes.Continuous) &&
                            this.summationObj != null &&
                            this.summationObj.Add(keyInc, (int)dValue, dTotalFlowVolume, timestamp, ref iSum))
                        {
                            this.inputSummationParticleChannels[keyInc].CopySettingsTo(writer);
                            writer.LocationID = locationId;
                            writer.WriteDataPoint(new DataPoint(iSum, timestamp, status));
                            iSum = 0;
                        }
                        // Normalized and mass values are written only for count channels whose
                        // normalized data set is enabled.
                        if (this.inputChannels[keyInc].Units.Equals(particlesPerCubicMeters) && this.inputCumulativeNormalizedParticleChannels[keyInc].Enabled)
                        {
                            this.inputCumulativeNormalizedParticleChannels[keyInc].CopySettingsTo(writer);
                            writer.LocationID = locationId;

                            if (dTotalFlowVolume > double.Epsilon)
                            {
                                // Normalized concentration is value divided by volume in cubic
                                // feet.
                                double CN = dValue / dTotalFlowVolume;
                                dataPoint = new DataPoint(CN, timestamp, status);
                                writer.WriteDataPoint(dataPoint);
                                double particleSize = this.inputChannels[keyInc].DataType.ToParticleSize();
                                string val = PropertyManager.Get("particle_density", 2.5).ToString();
                                double particleDensity = 0.0;
                                // The density property falls back to 2.5 when it does not parse.
                                // The mass uses this channel's size and the next particle
                                // channel's size, which is 0 for the last one.
                                double dParticleMass = double.TryParse(val, out particleDensity) ? Math.CalcParticleMass(particleSize, nextParticleSize, particleDensity) : Math.CalcParticleMass(particleSize, nextParticleSize, 2.5);

                                if (!this.m_sProductName.Equals("LPC"))
                                {
                                    // Particles per cubic meter is the differential divided by
                                    // volume in cubic meters; 600 over 0.0283 is about 21,200.
                                    // Multiplying by the mass factor gives the concentration.
                                    double PM = dParticle / dFlowVolume;
                                    double val1 = dParticleMass * PM;
                                    this.inputIAQMassConcentrationDataInputSettings[keyInc].CopySettingsTo(writer);
                                    writer.LocationID = locationId;
                                    writer.WriteDataPoint(new DataPoint(val1, timestamp, status));
                                }
                            }
                        }
                    }
                }
            }
            catch (Exception ex)
            {
                // Any exception rejects the reading, including parse failures and missing
                // dictionary keys.
                return false;
            }

            return true;
        }

        /// <summary>
        /// The users-enabled timer is stopped before the instrument is started on the controller,
        /// so no more users-enabled errors are reported.
        /// </summary>
        protected override bool StartInstrumentOnController()
        {
            lock (this.userEnabledTimer)
            {
                if (this.userEnabledTimer.Enabled)
                {
                    this.userEnabledTimer.Stop();
                }
            }
            return base.StartInstrumentOnController();
        }

        protected void UpdateStatus(IDeviceStatus deviceStatus)
        {
            // Cleared and then refilled. Readers of the read-only view can see it empty in
            // between, and a repeated key makes Add throw.
            this.statusDictionary.Clear();
            if (deviceStatus.StatusList.Any())
            {
                foreach (KeyValuePair<string, bool> keyValuePair in deviceStatus.StatusList)
                {
                    this.statusDictionary.Add(keyValuePair.Key, keyValuePair.Value);
                }
            }
        }

        /// <summary>
        /// Updates the dictionary used to populate the status window
        /// </summary>
        public override void UpdateStatusWindow()
        {
            // With no subscribers, nothing is built.
            if (this.StatusesChanged == null)
            {
                return;
            }

            var dict = new Dictionary<string, bool>();
            // The dictionary is built from the instrument structure's status, not from
            // statusDictionary.
            if (this.InstrumentPoint.Structure.Status != null)
            {
                foreach (var status in this.InstrumentPoint.Structure.Status.StatusList)
                {
                    dict.Add(status.Key, status.Value);
                }
            }

            this.StatusesChanged?.Invoke(dict);
        }

        /// <summary>
        /// Ignores missing or non-communicating statuses. It follows the instrument's running flag,
        /// yielding when stopped and re-enabling when running. Flow faults are reported as errors;
        /// otherwise the device is marked connected.
        /// </summary>
        private void ProcessRealTimeStatus(IDeviceStatus deviceStatus)
        {
            if (deviceStatus == null)
            {
                return;
            }

            if (!deviceStatus.Communicating)
            {
                return;
            }

            if (!deviceStatus.Running)
            {
                // A stopped instrument disables sampling and makes the driver yield, unless it is
                // already yielding or starting. The configuration is cloned first so the logged
                // change shows the difference.
                if (this.DriverState != DriverState.Yielding && this.DriverState != DriverState.Starting)
                {
                    // Shut off driver
                    var oldInstrCfgContact = DirectCast<ConfigInstrumentContact>(this.m_cfgContact.Clone(), typeof(ConfigInstrumentContact));
                    this.m_cfgContact.Sampling = false;
                    this.UpdateDriverState(DriverState.Yielding);
                    InstrumentContactServices.ForceUpdateInstrumentContactsEanable(this.m_cfgContact, false);
                    global::Instrumentation.RealTimeServices.LogChanges(this.m_cfgContact, oldInstrCfgContact);
                }
            }
            else if (this.DriverState != DriverState.Running && this.DriverState != DriverState.Stopped ||
                     this.previouslyUsersEnabled)
            {
                // The else-if condition groups as (not Running and not Stopped) or
                // previouslyUsersEnabled. The driver is therefore re-enabled from Yielding or
                // Starting, or whenever a users-enabled block came before.
                var oldInstrCfgContact = DirectCast<ConfigInstrumentContact>(this.m_cfgContact.Clone(), typeof(ConfigInstrumentContact));

                // re enable driver
                this.m_cfgContact.Enabled = true;
                this.m_cfgContact.Sampling = true;
                this.UpdateDriverState(DriverState.Running);
                InstrumentContactServices.ForceUpdateInstrumentContactsEanable(this.m_cfgContact, true);
                global::Instrumentation.RealTimeServices.LogChanges(this.m_cfgContact, oldInstrCfgContact);

                if (this.previouslyUsersEnabled)
                {
                    this.previouslyUsersEnabled = false;
                }
            }

            int iCount = 0;
            foreach (KeyValuePair<string, bool> keyValuePair in deviceStatus.StatusList)
            {
                // Any status key containing "flow" whose value is true counts as a bad-flow
                // fault. The error is reported and the method returns before the
                // connected state is refreshed.
                if (keyValuePair.Key.ToLower().Contains("flow") && keyValuePair.Value)
                {
                    iCount += 1;
                }
            }
            // Any flow fault marks a collection error with the bad-flow message, logs it as an
            // error and reports the driver status.
            if (iCount > 0 )
            {
                this.m_statusContact.DataCollectionErrorOccurred = true;
                this.m_statusContact.MeasurementErrorOccurred = false;
                this.m_statusContact.ErrorMessages.Clear();
                this.m_statusContact.ErrorMessages.Add(DortaTra.Core.Strings.DataStatusBadFlow);
                this.Log(true, true, DortaTra.Core.Strings.DataStatusBadFlow);
                this.UpdateDriverStatus();
                return;
            }

            // With no flow fault, the collection error only stays set while an invalid location is
            // recorded, and the device is reported as connected.
            this.m_statusContact.DataCollectionErrorOccurred = this.invalidLocationOccurred;
            this.m_statusContact.ErrorMessages.Clear();
            this.DeviceConnected();
            this.UpdateDriverStatus();
        }

        /// <summary>
        /// Throws ArgumentException when the object is not an instance of the given type, which
        /// includes a null object. Otherwise it returns the object cast to T.
        /// </summary>
        private static T DirectCast<T>(object o, Type type) where T : class
        {
            if (!type.IsInstanceOfType(o))
            {
                throw new ArgumentException();
            }

            var obj = o as T;
            if (obj == null && o != null)
            {
                throw new InvalidCastException();
            }

            return obj;
        }

        private DortaTra.DataStructures.DataSets.Status DetermineStatus(IDeviceStatus deviceStatus)
        {
            // Status keys are copied through IDictionary.Add, which throws on a repeated key.
            IDictionary<string, bool> statusList = new ConcurrentDictionary<string, bool>();
            foreach (var keyValuePair in deviceStatus.StatusList)
            {
                statusList.Add(keyValuePair.Key, keyValuePair.Value);
            }
            var instrumentStatus = StatusBits.None;
            // Each category adds its bit when any of its exact keys is true. "Bad Flow" and "Laser
            // Power" both true give BadFlow plus BadLaser.
            if (statusList.Select(di => di).ToList().Where(ic => FlowFaultStatusKeys.Contains(ic.Key) && ic.Value).ToList().Any())
            {
                instrumentStatus |= StatusBits.BadFlow;
            }
            if (statusList.Select(di => di).ToList().Where(ic => LaserFaultStatusKeys.Contains(ic.Key) && ic.Value).ToList().Any())
            {
                instrumentStatus |= StatusBits.BadLaser;
            }
            if (statusList.Select(di => di).ToList().Where(ic => ServiceFaultStatusKeys.Contains(ic.Key) && ic.Value).ToList().Any())
            {
                instrumentStatus |= StatusBits.Service;
            }
            return new DortaTra.DataStructures.DataSets.Status(instrumentStatus);
        }

        /// <summary>
        /// Builds the settings for every channel from the instrument structure, adds the four
        /// derived data sets for particle channels, computes the mass factors, and creates the
        /// summation object and the sample time and volume settings.
        /// </summary>
        private void InitializeChannelInputs()
        {
            // The location comes from the contact configuration, or from the instrument's settings
            // when there is no configuration.
            int defaultLocId = this.m_cfgContact?.LocationID ?? this.InstrumentPoint.Structure.Settings.Location;
            // The array is sized by channel count but indexed by Id minus one, so channel Ids must
            // run from 1 to the channel count.
            this.particleMass = new double[this.InstrumentPoint.Structure.Channels.Count];
            int prevKey = -1;

            double particleSize = 0.0;
            // The density text is read once and then parsed for each mass factor.
            var propertyMgrText = PropertyManager.Get("particle_density", 2.5).ToString();
            double particleDensity = 0.0;
            for (UInt16 iChannel = 0; iChannel < this.InstrumentPoint.Structure.Channels.Count; ++iChannel)
            {
                var channel = this.InstrumentPoint.Structure.Channels[iChannel];
                var key = channel.Id - 1;
                var units = new Units(channel.Units);
                var type = new DataType(channel.Label);
                var inputs = new InstrumentDataInputSettings
                {
                    Enabled = channel.Enabled,
                    LocationID = defaultLocId,
                    AggregateType = AggregateFunctionTypes.None,
                    VirtualFlag = false,
                    DataType = type,
                    Units = units,
                };

                // Every channel gets an entry, whatever its type.
                this.inputChannels[key] = inputs;

                // Only channels whose type is "particle", in any letter case, get derived data
                // sets and a mass factor.
                if (!channel.ChannelType.ToLowerInvariant().Equals("particle"))
                {
                    continue;
                }

                var nfi = new NumberFormatInfo();
                // The label is parsed as the particle size; a label of "0.5" gives 0.5. A default
                // NumberFormatInfo expects '.' as the decimal point, and a non-numeric label
                // throws.
                var particle = double.Parse(channel.Label, nfi);

                // The derived data sets are virtual and use the channel's key, so all five
                // dictionaries line up for particle channels.
                this.inputCumulativeNormalizedParticleChannels[key] = new InstrumentDataInputSettings
                {
                    Enabled = channel.Enabled,
                    LocationID = defaultLocId,
                    AggregateType = AggregateFunctionTypes.None,
                    Units = UnitTypes.ParticlesPerCubicFoot,
                    VirtualFlag = true,
                    DataType = DataType.CreateAirborneNormalizedParticleCountType(particle),
                };

                this.inputDifferentialParticleChannels[key] = new InstrumentDataInputSettings
                {
                    Enabled = channel.Enabled,
                    LocationID = defaultLocId,
                    AggregateType = AggregateFunctionTypes.None,
                    Units = UnitTypes.Count,
                    VirtualFlag = true,
                    DataType = DataType.CreateDifferentialParticleCountType(particle),
                };

                this.inputIAQMassConcentrationDataInputSettings[key] = new InstrumentDataInputSettings
                {
                    Enabled = channel.Enabled,
                    LocationID = defaultLocId,
                    AggregateType = AggregateFunctionTypes.None,
                    Units = UnitTypes.MicrogramsPerCubicMeter,
                    VirtualFlag = true,
                    DataType = DataType.CreateIAQMassConcentrationType(particle),
                };

                this.inputSummationParticleChannels[key] = new InstrumentDataInputSettings
                {
                    Enabled = channel.Enabled,
                    LocationID = defaultLocId,
                    AggregateType = AggregateFunctionTypes.None,
                    Units = UnitTypes.Count,
                    VirtualFlag = true,
                    DataType = DataType.CreateSummationParticleCountType(particle),
                };
                // A channel's mass factor is computed once the next particle size is known. With
                // sizes 0.3, 0.5 and 1.0, the first factor uses 0.3 and 0.5, the second uses 0.5
                // and 1.0, and the last stays 0.
                if (prevKey > -1)
                {
                    this.particleMass[prevKey] = double.TryParse(propertyMgrText, out particleDensity) ? Math.CalcParticleMass(particleSize, particle, particleDensity) : Math.CalcParticleMass(particleSize, particle, 2.5);
                }
                particleSize = particle;
                prevKey = key;
           }

            var summationType = PropertyManager.Get("summation_method_rolling", true) ? DortaTra.Database.Summation.SummationType.Rolling : DortaTra.Database.Summation.SummationType.Block;
            var volumeToCheck = PropertyManager.Get("summation_volume", 1.0);
            int sumVolUnit = 14;
            sumVolUnit = PropertyManager.Get("summation_volume_unit", sumVolUnit);
            var volumeToCheckUnit = new Units(DortaTra.Database.DataSets.UnitServices.TypeIDToTypeString((UnitTypeID)sumVolUnit));
            // The summation object is sized by the channel count and built from the same
            // properties that the real-time SaveData re-reads.
            this.summationObj = new DortaTra.Database.Summation(summationType, this.InstrumentPoint.Structure.Channels.Count, volumeToCheck, volumeToCheckUnit);

            // Sample time is a real data set in seconds.
            this.sampleTimeInputSettings = new InstrumentDataInputSettings
            {
                Enabled = true,
                LocationID = defaultLocId,
                DataType = DataTypes.SampleTime,
                Units = UnitTypes.Seconds,
            };

            // Sample volume is a virtual data set in cubic feet, written only when a flow rate is
            // set.
            this.inputSampleVolume = new InstrumentDataInputSettings
            {
                Enabled = true,
                LocationID = defaultLocId,
                DataType = DataTypes.SampleVolume,
                Units = UnitTypes.FeetCubed,
                VirtualFlag = true,
            };
        }
    }
#endregion
}
