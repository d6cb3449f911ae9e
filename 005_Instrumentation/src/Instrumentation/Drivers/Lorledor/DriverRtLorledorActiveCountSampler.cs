using System;
using DortaTra.Core;
using DortaTra.Database.Instrumentation;
using DortaTra.Database.DataSets;
using DortaTra.Database.Instrumentation.Devices;
using DortaTra.Database.Locations;
using DortaTra.DataStructures.Instrumentation.Devices;
using DortaTra.DataStructures.DataSets;
using DortaTra.DataStructures.Instrumentation.Drivers;
using DortaTra.DataStructures.Locations;
using Logging;
using Instrumentation.Protocols.Lorledor;
using Instrumentation.Protocols.Modbus;
using System.Threading.Tasks;
using System.Threading;

namespace Instrumentation.Drivers.Lorledor
{
    /// <summary>
    /// All traffic goes through the base queue: the third QueueMessage argument is a delay in
    /// milliseconds (StartInstrumentPoll passes its delay_in_ms there), and the last two arguments
    /// pick the handler for the reply and for a timeout. Much of the class branches on
    /// m_msgBuilder.ModbusMapVersion, which is only known after OnResponseDeviceInfo has run.
    /// </summary>
    public class DriverRtLorledorActiveCountSampler : DortaTra.Instrumentation.Drivers.DriverRtModbus
    {
        #region Polling Parameters Defines and Variables
        /// <summary>
        /// SendInitCommands reads this key from the driver parameters, stores the parsed value in
        /// m_HoldTime and writes it to the instrument as a high and a low register.
        /// </summary>
        public const string ParamHoldTimeKey = "hold_time";
        public const int ParamHoldTimeDefault = 0;
        public const int ParamHoldTimeMin = 0;
        public const int ParamHoldTimeMax = 86399;

        /// <summary>
        /// Read by SendInitCommands into m_SampleTime and written to the instrument as a high and a
        /// low register pair, the same way as the hold time.
        /// </summary>
        public const string ParamSampleTimeKey = "sample_time";
        public const int ParamSampleTimeDefault = 2119;
        public const int ParamSampleTimeMin = 1;
        public const int ParamSampleTimeMax = 86399;

        public const int ParamNumberOfSamplesMin = 1;

        /// <summary>
        /// Only element 0 of the split value is written (SetNumberOfCyclesRAC), which holds the
        /// whole count for values within the 1 to 40 range declared here.
        /// </summary>
        public const string ParamNumberOfCyclesKey = "number_of_cycles";
        public const int ParamNumberOfCyclesDefault = 1;
        public const int ParamNumberOfCyclesMin = 1;
        public const int ParamNumberOfCyclesMax = 40;

        public const string ParamSampleVolumeKey = "sample_volume";
        public const float ParamSampleVolumeDefault = 1.0f;
        public const float ParamSampleVolumeMin = 0.01f;

        public const string ParamSampleVolumeUnitsKey = "sample_volume_unit";
        public const int ParamSampleVolumeUnit = 1;

        public const int MAX_SUPPORTED_LOCATION_NUMBER = 255;

        /// <summary>
        /// Map versions at or above this value skip SetModeRemote/InstrumentStop at init, go to
        /// Running without InstrumentStart, read the Sampling and Pause bits into the contact
        /// config on every status poll, and get ResumeSamplingRAC on Stop.
        /// </summary>
        public const int REG_MAP_VERSION_WITH_PAUSE = 149;
        #endregion

        /// <summary>
        /// Set true on the older-map path once the status word shows a finished cycle; from then on
        /// a cleared running bit in that branch no longer raises the not-running error and restart.
        /// Only the constructor sets it back to false.
        /// </summary>
        private bool m_flagCycleStatus;
        /// <summary>
        /// Set by the newer-map status handler when sampling has ended and m_bUpdateClock is on;
        /// the same handler later sees it, clears it and queues one clock update, so the clock is
        /// written once per stop.
        /// </summary>
        private bool clockUpdateAfterLastSample;
        /// <summary>
        /// Cleared at the start of SendInitCommands and set by StartInstrumentPoll, so that each
        /// init seeds the serial-number poll at most once through that method.
        /// </summary>
        private bool instrumentPollingStarted;

        /// <summary>
        /// Holds the status word read from register 40003 by OnResponseDeviceInfo; SendInitCommands
        /// tests bit 0x0002 in it to decide whether the timing and location setup writes are sent.
        /// </summary>
        private int m_DeviceStatus;

        /// <summary>
        /// Reply handlers for the status reads queued by StartSampling and PauseSampling; they are
        /// bound in the constructor to OnResponseStartSampling and OnResponsePauseSampling.
        /// </summary>
        protected DortaTra.DataStructures.Instrumentation.Drivers.ResponseHandler m_delResponseStartSampling;
        protected DortaTra.DataStructures.Instrumentation.Drivers.ResponseHandler m_delResponsePauseSampling;

        public DriverRtLorledorActiveCountSampler()
            : base()
        {
            // Each handler is wrapped in a delegate field once here so that queued messages can
            // name the method their reply or timeout should reach; OnResponseData,
            // OnResponseDataBuffer and OnResponseBufferDownload are bound the same way.
            m_delResponseInit = new DortaTra.DataStructures.Instrumentation.Drivers.ResponseHandler(OnResponseInit);
            m_delResponseRunning = new DortaTra.DataStructures.Instrumentation.Drivers.ResponseHandler(OnResponseRunning);
            m_delResponseStopping = new DortaTra.DataStructures.Instrumentation.Drivers.ResponseHandler(OnResponseStopping);
            m_delResponseDeviceInfo = new DortaTra.DataStructures.Instrumentation.Drivers.ResponseHandler(OnResponseDeviceInfo);
            m_delResponseData = new DortaTra.DataStructures.Instrumentation.Drivers.ResponseHandler(OnResponseData);
            m_delTimeoutRestart = new DortaTra.DataStructures.Instrumentation.Drivers.TimeoutHandler(OnTimeoutRestart);
            m_delTimeoutStop = new DortaTra.DataStructures.Instrumentation.Drivers.TimeoutHandler(OnTimeoutStop);
            m_delResponseDataBuffer = new DortaTra.DataStructures.Instrumentation.Drivers.ResponseHandler(OnResponseDataBuffer);
            m_delResponseBufferDownload = new DortaTra.DataStructures.Instrumentation.Drivers.ResponseHandler(OnResponseBufferDownload);
            m_delResponseStartSampling = new DortaTra.DataStructures.Instrumentation.Drivers.ResponseHandler(OnResponseStartSampling);
            m_delResponsePauseSampling = new DortaTra.DataStructures.Instrumentation.Drivers.ResponseHandler(OnResponsePauseSampling);
            m_flagCycleStatus = false;
            m_DeviceStatus = 0;
        }

        #region Start/Stop Methods

        /// <summary>
        ///     Starts the instrument driver.
        /// </summary>
        /// <returns>Returns true on success; otherwise false.</returns>
        public override bool Start()
        {
            // Start fails without contact config or a message builder, before the base driver is
            // started, because every later step builds messages with m_msgBuilder and reads
            // m_cfgContact.
            if (m_cfgContact == null ||
                m_msgBuilder == null)
            {
                //failed to start - missing key data
                return false;
            }

            // The base driver must start before anything is queued; if it refuses, nothing is sent
            // and false is returned.
            if (!base.Start())
            {
                return false;
            }

            //Get device info first, response handler starts the instrument sampling    
            LorledorStarModbusMsgCommandID tag = LorledorStarModbusMsgCommandID.GetDeviceInfo;
            // Only the device-info read is queued here; its reply handler, OnResponseDeviceInfo,
            // validates the instrument and then queues the rest of the startup through
            // SendInitCommands, and a timeout goes to OnTimeoutRestart.
            QueueMessage(m_msgBuilder.BuildMessage(tag), (int)tag, 0, 2, 500,
                m_delResponseDeviceInfo, m_delTimeoutRestart);

            // Cleared on each start; OnResponseDeviceInfo sets it from the instrument before
            // calling SendInitCommands, which is the only reader here.
            m_DeviceStatus = 0;

            return true;
        }

        /// <summary>
        /// Queues the whole startup sequence in a fixed order; the reads named GetDataEnables,
        /// GetDataTypes, GetDataUnits, GetLocationNameCount and GetLocationNumber route replies to
        /// OnResponseInit, and most writes carry no reply handler, only the restart timeout.
        /// </summary>
        private void SendInitCommands()
        {
            if (m_cfgDriver == null ||
                m_cfgContact == null ||
                m_msgBuilder == null)
            {
                //failed to start - missing key data
                return;
            }

            // Cleared so StartInstrumentPoll, reached at the end of this method or from
            // OnResponseStartSampling, may seed a fresh serial-number poll for this run.
            instrumentPollingStarted = false;

            //unless this is the first (startup) set, this set should initiate from the MsgSent delegate
            //but we just don't have the opportunity to inject different code that way
            LorledorStarModbusMsgCommandID tag;

            // Only older register maps are switched to remote mode and stopped before
            // configuration; newer maps keep running, which lets a sampler already in progress
            // continue.
            if (m_msgBuilder.ModbusMapVersion < REG_MAP_VERSION_WITH_PAUSE)
            {
                tag = LorledorStarModbusMsgCommandID.SetModeRemote;
                QueueMessage(m_msgBuilder.BuildMessage(tag), (int)tag, 0, 2, 1000, m_delResponseInit,
                    m_delTimeoutRestart);

                tag = LorledorStarModbusMsgCommandID.InstrumentStop;
                QueueMessage(m_msgBuilder.BuildMessage(tag), (int)tag, 1000, 2,
                    1000, null, m_delTimeoutRestart);
            }

            // Queued with a 1000 ms delay after the preceding commands; of the three reads that
            // follow, OnResponseInit parses only the GetDataTypes reply, into the analog channel
            // settings.
            tag = LorledorStarModbusMsgCommandID.GetDataEnables;
            QueueMessage(m_msgBuilder.BuildMessage(tag), (int)tag, 1000, 2, 500, m_delResponseInit,
                m_delTimeoutRestart);

            tag = LorledorStarModbusMsgCommandID.GetDataTypes;
            QueueMessage(m_msgBuilder.BuildMessage(tag), (int)tag, 0, 2, 500,
                m_delResponseInit, m_delTimeoutRestart);

            tag = LorledorStarModbusMsgCommandID.GetDataUnits;
            QueueMessage(m_msgBuilder.BuildMessage(tag), (int)tag, 0, 2, 500,
                m_delResponseInit, m_delTimeoutRestart);

            // The zero written here never reaches the instrument: SendMessage replaces the value
            // of SetClockHigh and SetClockLow with the current time when each message is sent, and
            // SaveClock follows them.
            tag = LorledorStarModbusMsgCommandID.SetClockHigh;
            QueueMessage(m_msgBuilder.BuildMessage(tag, (short)0), (int)tag, 0, 2, 500,
                m_delResponseInit, m_delTimeoutRestart);

            tag = LorledorStarModbusMsgCommandID.SetClockLow;
            QueueMessage(m_msgBuilder.BuildMessage(tag, (short)0), (int)tag, 0, 2, 500, null,
                m_delTimeoutRestart);

            tag = LorledorStarModbusMsgCommandID.SaveClock;
            QueueMessage(m_msgBuilder.BuildMessage(tag), (int)tag, 0, 2, 500,
                m_delResponseInit, m_delTimeoutRestart);

            // int.Parse throws on a value it rejects; the exception leaves this method, is logged
            // by the catch in OnResponseDeviceInfo, and the remaining init commands are not
            // queued.
            string sHoldTime = m_cfgDriver.Parameters.get_Param(ParamHoldTimeKey);
            m_HoldTime = int.Parse(sHoldTime);
            string sParam = m_cfgDriver.Parameters.get_Param(ParamSampleTimeKey);
            m_SampleTime = int.Parse(sParam);
            short nValue;
            string sNumberOfCyclesKey = m_cfgDriver.Parameters.get_Param(ParamNumberOfCyclesKey);

            // Bit 0x0002 is the bit the other handlers treat as Sampling. On newer maps with
            // sampling already under way, the initial delay, cycle count, hold and sample times,
            // location name and SaveAll writes are all skipped; older maps always get them.
            if ((m_DeviceStatus & 0x0002) == 0 || m_msgBuilder.ModbusMapVersion < REG_MAP_VERSION_WITH_PAUSE)
            {

                tag = LorledorStarModbusMsgCommandID.SetInitialDelayHigh;
                QueueMessage(m_msgBuilder.BuildMessage(tag, (short)0), (int)tag, 0, 2, 500, null, m_delTimeoutRestart);

                tag = LorledorStarModbusMsgCommandID.SetInitialDelayLow;
                QueueMessage(m_msgBuilder.BuildMessage(tag, (short)0), (int)tag, 0, 2, 500, null, m_delTimeoutRestart);

                nValue = 0;
                try
                {
                    // The cycle count string has not been parsed yet; if int.Parse rejects it, the
                    // empty catch leaves nValue at 0 and a cycle count of 0 is written.
                    nValue = ExpressConvert.IntToShorts(int.Parse(sNumberOfCyclesKey))[0];
                }
                catch { }
                tag = LorledorStarModbusMsgCommandID.SetNumberOfCyclesRAC;
                QueueMessage(m_msgBuilder.BuildMessage(tag, nValue), (int)tag, 0, 2, 500, null, m_delTimeoutRestart);

                // Element 1 of IntToShorts goes to each High register and element 0 to each Low
                // register, for hold time, sample time and the clock alike. If the split puts the
                // low word in element 0, a value of 86399 (0x1517F) is written as high 1 and low
                // 0x517F.
                tag = LorledorStarModbusMsgCommandID.SetHoldTimeHigh;
                nValue = 0;
                try
                {
                    nValue = ExpressConvert.IntToShorts(int.Parse(sHoldTime))[1];
                }
                catch { }
                QueueMessage(m_msgBuilder.BuildMessage(tag, nValue), (int)tag, 0, 2, 500, null, m_delTimeoutRestart);

                tag = LorledorStarModbusMsgCommandID.SetHoldTimeLow;
                try
                {
                    nValue = ExpressConvert.IntToShorts(int.Parse(sHoldTime))[0];
                }
                catch { }
                QueueMessage(m_msgBuilder.BuildMessage(tag, nValue), (int)tag, 0, 2, 500, null, m_delTimeoutRestart);

                nValue = 0;
                try
                {
                    nValue = ExpressConvert.IntToShorts(int.Parse(sParam))[1];
                }
                catch { }
                tag = LorledorStarModbusMsgCommandID.SetSampleTimeHigh;
                QueueMessage(m_msgBuilder.BuildMessage(tag, nValue), (int)tag, 0, 2, 500, null, m_delTimeoutRestart);

                try
                {
                    nValue = ExpressConvert.IntToShorts(int.Parse(sParam))[0];
                }
                catch { }
                tag = LorledorStarModbusMsgCommandID.SetSampleTimeLow;
                QueueMessage(m_msgBuilder.BuildMessage(tag, nValue), (int)tag, 0, 2, 500, null, m_delTimeoutRestart);

                m_bHasLocNames = false;

                //setup the h/h trainer location name
                if ((m_msgBuilder.ModbusMapVersion >= 138) && (m_cfgContact.LocationID <= 200))
                {
                    // The reply goes to OnResponseInit, which passes it through ResponseInitBase
                    // but parses nothing further for this command.
                    tag = LorledorStarModbusMsgCommandID.GetLocationNameCount;
                    QueueMessage(m_msgBuilder.BuildMessage(tag), (int)tag, 0, 2, 500, m_delResponseInit,
                        m_delTimeoutRestart);

                    int nNamesPerLocation = 4;

                    // m_bAreLocationNamesHalved comes from bit 0x0008 of register 40050 in
                    // OnResponseDeviceInfo; when set, each location gets two name registers
                    // instead of four.
                    if (m_bAreLocationNamesHalved)
                    {
                        //by checking like this model/reg map..compatibility we can be dumber
                        nNamesPerLocation /= 2;
                    }

                    tag = LorledorStarModbusMsgCommandID.SetLocationName;
                    // When the location is not in LocationServices, no name registers are written
                    // but SaveAll is still queued below.
                    ConfigLocation cfgLoc = LocationServices.Items[m_cfgContact.LocationID];
                    // Each location owns a block of nNamesPerLocation registers starting at 40200.
                    // For LocationID 3 with four names the writes go to 40208 through 40211; with
                    // halved names they go to 40204 and 40205.
                    int nAddress = ((m_cfgContact.LocationID - 1) * nNamesPerLocation);

                    if (cfgLoc != null)
                    {
                        for (int nIndex = 0; nIndex <= (nNamesPerLocation - 1); nIndex++)
                        {
                            LorledorStarModbusMsgCommandID tagThis = tag;

                            // Register nIndex carries the characters at positions nIndex*2 and
                            // nIndex*2+1 of the short name, so four registers cover the first
                            // eight characters and two registers the first four.
                            nValue = ExpressConvert.StrToShorts(cfgLoc.NameShort, nIndex * 2, (nIndex * 2) + 1)[0];

                            // The write is built directly, not through m_msgBuilder, because the
                            // register address depends on the location; it is still queued under
                            // the SetLocationName tag so it is matched like the other init
                            // commands.
                            DriverMsgCommandModbusWriteReg msg =
                                new DriverMsgCommandModbusWriteReg(DriverID, null, (short)m_msgBuilder.DeviceAddress, 40200 + nIndex + nAddress, nValue);

                            QueueMessage(msg, (int)tagThis, 0, 2, 500,
                                null, m_delTimeoutRestart);
                        }
                    }

                }

                // SaveAll is the last write of the skipped block and comes after all setup writes
                // above it.
                tag = LorledorStarModbusMsgCommandID.SaveAll;
                QueueMessage(m_msgBuilder.BuildMessage(tag), (int)tag, 0, 2, 500, null,
                    m_delTimeoutRestart);
            }

            //set lorledor-rac location number
            tag = LorledorStarModbusMsgCommandID.SetLocationNumber;
            // The location number is written after a 1000 ms delay and then read back with
            // GetLocationNumber; both happen on every start, even when the setup block above was
            // skipped.
            QueueMessage(m_msgBuilder.BuildMessage(tag, (short)m_cfgContact.LocationID), (int)tag, 1000,
                2, 500, null, m_delTimeoutRestart);

            tag = LorledorStarModbusMsgCommandID.GetLocationNumber;
            QueueMessage(m_msgBuilder.BuildMessage(tag), (int)tag, 0, 2, 500,
                m_delResponseInit, m_delTimeoutRestart);

            // The field is reset and that same value is written to the instrument as the data
            // index, so driver and instrument start from the same index.
            m_RecordIndex = -1;
            tag = LorledorStarModbusMsgCommandID.SetDataIndex;
            QueueMessage(m_msgBuilder.BuildMessage(tag, m_RecordIndex), (int)tag, 1000, 2, 500,
                null, m_delTimeoutRestart);

            //-------------------------------------------------
            // If the Contact is configured to trigger an offload/initial download:
            if (m_NumberOfBufferRecords > 0 && m_cfgContact.DataBufferDownloadEnabled)
            {
                // m_NumberOfBufferRecords is the record count read from register 40024 in
                // OnResponseDeviceInfo; the download starts only when records exist and the
                // contact enables it, and its reply goes to m_delResponseBufferDownload.
                tag = LorledorStarModbusMsgCommandID.GetData;
                QueueMessage(m_msgBuilder.BuildMessage(tag), (int)tag, 0, 2, 1000,
                    m_delResponseBufferDownload, m_delTimeoutRestart);
            }

            if (m_msgBuilder.ModbusMapVersion < REG_MAP_VERSION_WITH_PAUSE)
            {

                // On older maps startup ends here; the InstrumentStart reply reaches
                // OnResponseRunning, whose InstrumentStart case performs the same Running-state
                // steps that newer maps run inline below.
                tag = LorledorStarModbusMsgCommandID.InstrumentStart;
                QueueMessage(m_msgBuilder.BuildMessage(tag), (int)tag, 0, 2, 1000,
                    m_delResponseRunning, m_delTimeoutRestart);

                return;
            }

            // Newer maps are treated as already running: the state, log entry, status text and
            // data-check time are set here without sending InstrumentStart.
            UpdateDriverState(DortaTra.DataStructures.Instrumentation.Drivers.DriverState.Running);
            this.Log(true, false, Strings.LogDriverRTInstrumentStarted);

            if (m_statusContact != null)
            {
                m_statusContact.DriverMessage = Strings.DriverStatusSampling;
                UpdateDriverStatus();
            }

            // Stamped with local time when the driver enters Running, in the same way
            // OnResponseRunning does after InstrumentStart.
            m_LastRealTimeDataCheck = DateTime.Now;

            // With a pending buffer download the oldest record is cached first and the poll is not
            // seeded here; otherwise StartInstrumentPoll queues the first serial-number read after
            // its default 15000 ms delay.
            if (m_cfgContact.DataBufferDownloadEnabled && m_NumberOfBufferRecords > 0)
            {
                m_BufferFirstRecordTime = DateTime.Now;
                m_BufferArrayList.Clear();
                CacheOldestRecord();
            }
            else
            {
                StartInstrumentPoll();
            }

        }

          /// <summary>
        ///     Stops the instrument driver.
        /// </summary>
        public override void Stop()
        {

            // The base driver is stopped before the stop commands are queued; without a message
            // builder the driver is only marked Stopped and nothing is sent.
            base.Stop();

            if (m_msgBuilder == null)
            {
                UpdateDriverState(DortaTra.DataStructures.Instrumentation.Drivers.DriverState.Stopped);
                return;
            }

            LorledorStarModbusMsgCommandID tag;

            // ResumeSamplingRAC goes to the front of the queue, ahead of InstrumentStop, so a
            // paused instrument is resumed before it is stopped; older maps have no pause state
            // and skip it.
            if (m_msgBuilder.ModbusMapVersion >= REG_MAP_VERSION_WITH_PAUSE)
            {
                //just in case in the pause state
                tag = LorledorStarModbusMsgCommandID.ResumeSamplingRAC;
                QueueMessageToFront(m_msgBuilder.BuildMessage(tag), (int)tag, 0, 2,
                    1000, null, m_delTimeoutRestart);
            }

            // InstrumentStop and then SetModeLocal (after a 1000 ms delay) both route replies to
            // m_delResponseStopping and timeouts to m_delTimeoutStop rather than the restart
            // handler.
            tag = LorledorStarModbusMsgCommandID.InstrumentStop;
            QueueMessage(m_msgBuilder.BuildMessage(tag), (int)tag, 0, 2, 500, m_delResponseStopping,
                m_delTimeoutStop);

            tag = LorledorStarModbusMsgCommandID.SetModeLocal;
            QueueMessage(m_msgBuilder.BuildMessage(tag), (int)tag, 1000, 2, 500, m_delResponseStopping,
                m_delTimeoutStop);

            // Every contact config matching this contact on ContactID, ConnectionType,
            // ConnectionID and LocationID has its connected, sampling and pause flags cleared now,
            // without waiting for the stop replies.
            foreach (ConfigInstrumentContact cfgContact in InstrumentContactServices.InstrumentContacts)
            {
                if (cfgContact.ContactID == m_cfgContact.ContactID &&
                    cfgContact.ConnectionType == m_cfgContact.ConnectionType &&
                    cfgContact.ConnectionID == m_cfgContact.ConnectionID &&
                    cfgContact.LocationID == m_cfgContact.LocationID)
                {
                    cfgContact.RACConnected = false;
                    cfgContact.Sampling = false;
                    cfgContact.Pause = false;
                }
            }
        }

        private void SoftStop()
        {
            if (m_msgBuilder == null)
            {
                UpdateDriverState(DortaTra.DataStructures.Instrumentation.Drivers.DriverState.Stopped);
          
            }
            // Queues the same InstrumentStop and SetModeLocal pair as Stop, but does not stop the
            // base driver or touch the contact flags; the older-map cycle-done path calls it while
            // polling continues.
            LorledorStarModbusMsgCommandID tag = LorledorStarModbusMsgCommandID.InstrumentStop;
            QueueMessage(m_msgBuilder.BuildMessage(tag), (int)tag, 0, 2, 500, m_delResponseStopping,
                m_delTimeoutStop);

            tag = LorledorStarModbusMsgCommandID.SetModeLocal;
            QueueMessage(m_msgBuilder.BuildMessage(tag), (int)tag, 1000, 2, 500, m_delResponseStopping,
                m_delTimeoutStop);
        }

        public override void StartSampling()
        {
           // The work runs on a thread-pool task, so StartSampling returns at once; after a 10
           // second sleep the state is set to Running and a status read is put at the front of the
           // queue for OnResponseStartSampling to act on.
           Task.Run(() => 
            {
                Thread.Sleep(10000);
                UpdateDriverState(DortaTra.DataStructures.Instrumentation.Drivers.DriverState.Running);
                LorledorStarModbusMsgCommandID tag = LorledorStarModbusMsgCommandID.GetDeviceStatus;
                QueueMessageToFront(m_msgBuilder.BuildMessage(tag), (int)tag, 0, 2, 500, m_delResponseStartSampling,
                    m_delTimeoutRestart);
                return;

            });

        }

        public override void StopSampling()
        {
            // Unlike Stop, only InstrumentStop is sent, and it goes to the front of the queue so
            // it is not held behind pending polls.
            Log(false, false, Strings.LogDriverRTInstrumentStopSampling);
            if (m_msgBuilder == null)
            {
                UpdateDriverState(DortaTra.DataStructures.Instrumentation.Drivers.DriverState.Stopped);
                return;
            }

            LorledorStarModbusMsgCommandID tag = LorledorStarModbusMsgCommandID.InstrumentStop;
            QueueMessageToFront(m_msgBuilder.BuildMessage(tag), (int)tag, 0, 2, 500, m_delResponseStopping,
                m_delTimeoutStop);
        }

        public override void PauseSampling()
        {
            Log(false, false, Strings.LogDriverRTInstrumentPauseSampling);
            // The status word is read first, at the front of the queue, and
            // OnResponsePauseSampling sends PauseRAC only when the instrument is sampling and not
            // already paused.
            UpdateDriverState(DortaTra.DataStructures.Instrumentation.Drivers.DriverState.Running);
            LorledorStarModbusMsgCommandID tag = LorledorStarModbusMsgCommandID.GetDeviceStatus;
            QueueMessageToFront(m_msgBuilder.BuildMessage(tag), (int)tag, 0, 2, 500, m_delResponsePauseSampling,
                m_delTimeoutRestart);
        }
        #endregion

        #region Event/Delegate Callback Handling


        #region OnResponseInit

        private void OnResponseInit(object sender, DortaTra.DataStructures.Instrumentation.Drivers.EventArgsDriverMsgResponse e)
        {
            // ResponseInitBase decides whether the reply is processed; every init reply goes
            // through it, and only GetDataTypes gets further parsing below.
            if (!ResponseInitBase(sender, e))
            {
                return;
            }

            try
            {
                // Identify the device parameters from the requester tag

                DriverMsgTagRt tagSent;
                short[] arrRegs;
                int nStart, nStop;
                int nIndex;

                // The tag is cast to DriverMsgTagRt; a reply whose tag is another type raises an
                // exception that the catch below logs.
                tagSent = (DriverMsgTagRt)e.Message.CommandSent.Tag;

                // Now pickup the register info from the message
                if (e.Message is DriverMsgResponseModbusReadRegs)
                {
                    // Parse the message and pickup the response
                    arrRegs = ((DriverMsgResponseModbusReadRegs)e.Message).ReadRegisters;
                }
                else
                {
                    arrRegs = null;
                }

                // Only the GetDataTypes reply is parsed. The other init replies go through
                // ResponseInitBase alone.
                if (tagSent.CommandID == (int)LorledorStarModbusMsgCommandID.GetDataTypes)
                {
                    // Multi-Sampler instrument supporting DAFS only does has liquid measurement with fixed parameters.
                    // DortaTra tries to collect liquid measurement normally as liquid sample volume may have actual user input.
                    if (m_sProductName.Equals("LPC"))
                    {
                        // m_sProductName was set by OnResponseDeviceInfo, which runs before
                        // SendInitCommands queues this read; "LPC" selects the liquid sample
                        // volume data type, any other product the plain one.
                        m_inputSampleVolume.DataType = DataTypes.LiquidSampleVolume;
                    }
                    else
                    {
                        m_inputSampleVolume.DataType = DataTypes.SampleVolume;
                    }
                    
                    string sDataType;

                    // Channel type names occupy register pairs 30041 to 30071 in steps of two;
                    // with a constant-offset address conversion that is 16 pairs, giving channel
                    // indexes 0 to 15 and instrument channels 1 to 16. The zero-based addresses
                    // index arrRegs directly, so the reply must start at the base of that register
                    // block.
                    nStop = ModbusConvert.PlcAddressToZeroBasedAddress(30071);
                    InstrumentDataInputSettings inputSettings;
                    for (nIndex = 0, nStart = ModbusConvert.PlcAddressToZeroBasedAddress(30041);
                        nStart <= nStop;
                        nIndex++, nStart += 2)
                    {
                        sDataType = ExpressConvert.ShortsToStr(arrRegs, nStart, nStart + 1);
                        inputSettings = m_inputAnalogChannels[nIndex];
                        inputSettings.DataType = new DataType(sDataType);
                        inputSettings.InstrumentChannel = (short)(nIndex + 1);

                        // A channel whose type is None or not selectable is disabled; a
                        // calibration reference stays as it is but gets instrument channel 0.
                        // Enabled is never set to true here, so a channel keeps whatever enabled
                        // state it already had.
                        if (inputSettings.DataType.Equals(DataTypes.None)
                            || !inputSettings.DataType.IsSelectable())
                        {
                            inputSettings.Enabled = false;
                        }
                        else if (inputSettings.DataType.Equals(DataTypes.CalibrationReference))
                        {
                            inputSettings.InstrumentChannel = (short)0;
                        }
                    }
                }

            }
            catch (Exception ex)
            {
                DiagnosticServices.Log(ex);
            }

        }

        #endregion OnResponseInit

        #region OnResponseRunning

        private void OnResponseRunning(object sender, DortaTra.DataStructures.Instrumentation.Drivers.EventArgsDriverMsgResponse e)
        {
            // Handles every reply of the polling loop; each guard drops a reply that lacks the
            // contact config, the event, the message, the command sent or its tag.
            if (m_cfgContact == null || e == null)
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

            if (e.Message.CommandSent.Tag == null)
            {
                return;
            }

            try
            {
                // Pickup the information sent out with the command
                DriverMsgTagRt tagSent;
                short[] arrRegs;

                tagSent = (DriverMsgTagRt)e.Message.CommandSent.Tag;
                if (e.Message is DriverMsgResponseModbusReadRegs)
                {
                    // Parse the message and pickup the response
                    arrRegs = ((DriverMsgResponseModbusReadRegs)e.Message).ReadRegisters;
                }
                else
                {
                    arrRegs = null;
                }

                switch ((LorledorStarModbusMsgCommandID)tagSent.CommandID)
                {
                    // Reached only on older maps, where SendInitCommands ends with
                    // InstrumentStart; it performs the Running-state work and either caches the
                    // oldest buffered record or starts the serial-number loop.
                    case LorledorStarModbusMsgCommandID.InstrumentStart:
                        {
                            UpdateDriverState(DortaTra.DataStructures.Instrumentation.Drivers.DriverState.Running);
                            this.Log(true, false, Strings.LogDriverRTInstrumentStarted);

                            if (m_statusContact != null)
                            {
                                m_statusContact.DriverMessage = Strings.DriverStatusSampling;
                                UpdateDriverStatus();
                            }

                            m_LastRealTimeDataCheck = DateTime.Now;

                            if (m_cfgContact.DataBufferDownloadEnabled && m_NumberOfBufferRecords > 0)
                            {
                                m_BufferFirstRecordTime = DateTime.Now;
                                m_BufferArrayList.Clear();
                                CacheOldestRecord();
                            }
                            else
                            {
                                LorledorStarModbusMsgCommandID tag = LorledorStarModbusMsgCommandID.GetSerialNumber;
                                // Queued with a 15000 ms delay and with this same handler as its
                                // reply handler, which is what turns the serial read into a
                                // repeating poll.
                                QueueMessage(m_msgBuilder.BuildMessage(tag), (int)tag, 15000, 2, 500, m_delResponseRunning,
                                    m_delTimeoutRestart);
                            }
                        }
                        break;

                    case LorledorStarModbusMsgCommandID.GetSerialNumber:
                        // The serial number in the first two registers is compared with the
                        // instrument ID read at device-info time; a different value means another
                        // instrument answers on this connection, so the driver restarts through
                        // Start and re-reads the device info.
                        if (m_statusContact.InstrumentID == ExpressConvert.ShortsToInt(arrRegs[0], arrRegs[1]))
                        {
                            LorledorStarModbusMsgCommandID tag = LorledorStarModbusMsgCommandID.GetDeviceStatus;
                            QueueMessage(m_msgBuilder.BuildMessage(tag), (int)tag, 0, 2, 500, m_delResponseRunning,
                                m_delTimeoutRestart);
                        }
                        else
                        {
                            Log(true, true, DortaTra.Core.Strings.LogDriverRTNewInstrumentDetected);
                            Start();
                        }
                        break;

                    case LorledorStarModbusMsgCommandID.GetDeviceStatus:

                        // Older maps stop the instrument after each cycle, so this branch watches
                        // bit 0x80 for a finished cycle; newer maps go to the else branch and read
                        // the Sampling and Pause bits instead.
                        if (m_msgBuilder.ModbusMapVersion < REG_MAP_VERSION_WITH_PAUSE)
                        {
                            if ((arrRegs[0] & 0x80) != 0)    //Cycle Done
                            {
                                //Retrieve Data
                                if ((arrRegs[0] & 0x0004) != 0)
                                {
                                    Logging.DiagnosticServices.LogDebug(string.Format("Location {0} - New Data Flag set, retrieving latest record.", InstrumentContactConfig.LocationID));
                                    LorledorStarModbusMsgCommandID tag = LorledorStarModbusMsgCommandID.GetData;
                                    // GetData is put at the front of the queue so the new record
                                    // is read before the SoftStop commands queued further down in
                                    // this branch.
                                    QueueMessageToFront(m_msgBuilder.BuildMessage(tag), (int)tag, 0, 2,
                                        1000, m_delResponseData,
                                        m_delTimeoutRestart);

                                    // When m_bUpdateClock is set, the clock writes queued here get
                                    // their time from SendMessage at send time, as at startup.
                                    if (m_bUpdateClock)
                                    {
                                        //Update Clock on this sampler
                                        Logging.DiagnosticServices.LogInfo(string.Format("Location {0} - Attempting to update instrument clock.", InstrumentContactConfig.LocationID));
                                        tag = LorledorStarModbusMsgCommandID.SetClockHigh;
                                        QueueMessage(m_msgBuilder.BuildMessage(tag, (short)0), (int)tag, 0, 2, 500, m_delResponseInit,
                                            m_delTimeoutRestart);

                                        tag = LorledorStarModbusMsgCommandID.SetClockLow;
                                        QueueMessage(m_msgBuilder.BuildMessage(tag, (short)0), (int)tag, 0, 2, 500, null,
                                            m_delTimeoutRestart);

                                        tag = LorledorStarModbusMsgCommandID.SaveClock;
                                        QueueMessage(m_msgBuilder.BuildMessage(tag), (int)tag, 0, 2, 500, m_delResponseInit,
                                            m_delTimeoutRestart);
                                    }

                                }

                                {
                                    LorledorStarModbusMsgCommandID tag = LorledorStarModbusMsgCommandID.GetSerialNumber;
                                    // The next serial poll is queued in every cycle-done case,
                                    // after 15 seconds, so polling continues while SoftStop halts
                                    // the instrument.
                                    QueueMessage(m_msgBuilder.BuildMessage(tag), (int)tag, 15000, 2, 500, m_delResponseRunning,
                                        m_delTimeoutRestart);
                                }
                                //Soft Stop the device
                                SoftStop();
                                // Once set, a later cleared running bit on this path is taken as
                                // the normal end of a cycle and does not trigger the error and
                                // restart below.
                                m_flagCycleStatus = true;
                            }
                            else if ((arrRegs[0] & 0x0001) == 0 & (m_flagCycleStatus == false))  //Not Running
                            {
                                // Running bit 0x0001 clear before any cycle has finished: the
                                // contact shows a data collection error with the not-running
                                // message, and Start re-runs the whole startup sequence from the
                                // device-info read.
                                m_statusContact.DataCollectionErrorOccurred = true;
                                m_statusContact.MeasurementErrorOccurred = false;
                                m_statusContact.ErrorMessages.Clear();
                                m_statusContact.ErrorMessages.Add(Strings.LogDriverRTInstrumentNotRunning);
                                UpdateDriverStatus();
                                this.Log(true, true, Strings.LogDriverRTInstrumentNotRunning);
                                Start();
                            }
                            else
                            {
                                //'Other' is assumed running ok
                                //Retrieve Data
                                if ((arrRegs[0] & 0x0004) != 0)
                                {
                                    Logging.DiagnosticServices.LogDebug(string.Format("Location {0} - New Data Flag set, retrieving latest record.", InstrumentContactConfig.LocationID));
                                    LorledorStarModbusMsgCommandID tag = LorledorStarModbusMsgCommandID.GetData;
                                    QueueMessage(m_msgBuilder.BuildMessage(tag), (int)tag, 0, 2,
                                        1000, m_delResponseData, m_delTimeoutRestart);
                                }

                                {
                                    LorledorStarModbusMsgCommandID tag = LorledorStarModbusMsgCommandID.GetSerialNumber;
                                    QueueMessage(m_msgBuilder.BuildMessage(tag), (int)tag, 15000, 2, 500, m_delResponseRunning,
                                        m_delTimeoutRestart);

                                }

                            }
                        }
                        else
                        {
                            // Mirrors the instrument's state into each matching contact config:
                            // Sampling from bit 0x0002, Pause from bit 0x0100 but forced false
                            // while not sampling, then the database is updated once per matching
                            // contact.
                            foreach (ConfigInstrumentContact cfgContact in InstrumentContactServices.InstrumentContacts)
                            {
                                if (cfgContact.ContactID == m_cfgContact.ContactID &&
                                    cfgContact.ConnectionType == m_cfgContact.ConnectionType &&
                                    cfgContact.ConnectionID == m_cfgContact.ConnectionID &&
                                    cfgContact.LocationID == m_cfgContact.LocationID)
                                {
                                    cfgContact.Sampling = (arrRegs[0] & 0x0002) != 0;
                                    if (!cfgContact.Sampling)
                                    {
                                        cfgContact.Pause = false;
                                    }
                                    else
                                    {
                                        cfgContact.Pause = (arrRegs[0] & 0x0100) != 0;
                                    }
                                    int nLocationID = cfgContact.LocationID;
                                    cfgContact.LocationID = 0;
                                    cfgContact.LocationID = nLocationID;
                                    RealTimeServices.UpdateDatabase();
                                    // Sampling has stopped and clock updates are enabled, so a
                                    // clock write is scheduled for the end of this handler.
                                    if (cfgContact.Sampling == false && m_bUpdateClock == true)
                                    {
                                        clockUpdateAfterLastSample = true;
                                    }
                                }
                            }

                            // On newer maps a cleared running bit always raises the not-running
                            // error and restarts, since m_flagCycleStatus is not consulted here.
                            if ((arrRegs[0] & 0x0001) == 0)  //Not Running
                            {
                                m_statusContact.DataCollectionErrorOccurred = true;
                                m_statusContact.MeasurementErrorOccurred = false;
                                m_statusContact.ErrorMessages.Clear();
                                m_statusContact.ErrorMessages.Add(Strings.LogDriverRTInstrumentNotRunning);
                                UpdateDriverStatus();
                                this.Log(true, true, Strings.LogDriverRTInstrumentNotRunning);
                                Start();
                            }
                            else
                            {
                                //'Other' is assumed running ok
                                //Retrieve Data
                                if ((arrRegs[0] & 0x0004) != 0)
                                {
                                    Logging.DiagnosticServices.LogDebug(string.Format("Location {0} - New Data Flag set, retrieving latest record.", InstrumentContactConfig.LocationID));
                                    LorledorStarModbusMsgCommandID tag = LorledorStarModbusMsgCommandID.GetData;
                                    QueueMessage(m_msgBuilder.BuildMessage(tag), (int)tag, 0, 2,
                                        1000, m_delResponseData, m_delTimeoutRestart);
                                }

                                {
                                    LorledorStarModbusMsgCommandID tag = LorledorStarModbusMsgCommandID.GetSerialNumber;
                                    QueueMessage(m_msgBuilder.BuildMessage(tag), (int)tag, 15000, 2, 500, m_delResponseRunning,
                                        m_delTimeoutRestart);

                                }
                            }


                            //Update lorledor rac to clear to new date/time and set new clock
                            if (clockUpdateAfterLastSample == true)
                            {
                                clockUpdateAfterLastSample = false;

                                LorledorStarModbusMsgCommandID tag = LorledorStarModbusMsgCommandID.SetClockHigh;
                                QueueMessage(m_msgBuilder.BuildMessage(tag, (short)0), (int)tag, 0, 2, 500, m_delResponseInit,
                                    m_delTimeoutRestart);

                                tag = LorledorStarModbusMsgCommandID.SetClockLow;
                                QueueMessage(m_msgBuilder.BuildMessage(tag, (short)0), (int)tag, 0, 2, 500, null,
                                    m_delTimeoutRestart);

                                tag = LorledorStarModbusMsgCommandID.SaveClock;
                                QueueMessage(m_msgBuilder.BuildMessage(tag), (int)tag, 0, 2, 500, m_delResponseInit,
                                    m_delTimeoutRestart);

                            }

                        }

                        break;

                    // Any other command reaching this handler is unexpected and restarts the
                    // driver through Start.
                    default:
                        Start();
                        break;
                }
            }
            catch (Exception ex)
            {
                DiagnosticServices.Log(ex);
            }

        }
        #endregion OnResponseRunning

        #region OnResponseDeviceInfo

        private void OnResponseDeviceInfo(object sender, DortaTra.DataStructures.Instrumentation.Drivers.EventArgsDriverMsgResponse e)
        {
            // Parses the device-info block and decides whether startup continues; nothing is
            // queued unless every check passes and SendInitCommands is reached at the end.
            if (m_cfgContact == null || e == null)
            {
                return;
            }

            if (e.Message == null)
            {
                return;
            }

            try
            {
                ConfigInstrument cfgInstrument;
                // The reply is cast to a register read; any other message type throws and is
                // logged by the catch, and an empty register array ends processing.
                DriverMsgResponseModbusReadRegs msg = (DriverMsgResponseModbusReadRegs)e.Message;

                if (msg.ReadRegisters == null)
                {
                    return;
                }

                if (msg.ReadRegisters.Length == 0)
                {
                    return;
                }

                string strValue;
                Units volumeUnits;
                float fFlowRate, fViewMultiplier;
                int nInstrumentID;

                // Process the instrument ID
                int nAddress = ModbusConvert.PlcAddressToZeroBasedAddress(40005);
                int nAddressLow = ModbusConvert.PlcAddressToZeroBasedAddress(40006);
                // The instrument ID combines registers 40005 and 40006; OnResponseRunning later
                // compares the serial-number read against this value stored in m_statusContact.
                nInstrumentID = ExpressConvert.ShortsToInt(msg.ReadRegisters[nAddress], msg.ReadRegisters[nAddressLow]);
                m_statusContact.InstrumentID = nInstrumentID;

                // Process the series name
                nAddress = ModbusConvert.PlcAddressToZeroBasedAddress(40007);
                strValue = ExpressConvert.ShortsToStr(msg.ReadRegisters, nAddress, nAddress + 7);
                // Upper-cased and trimmed so the later comparisons with "LPC" and "VIABLE" do not
                // depend on case or padding.
                m_sProductName = strValue.ToUpper().Trim();

                // Process the model name
                nAddress = ModbusConvert.PlcAddressToZeroBasedAddress(40015);
                strValue = ExpressConvert.ShortsToStr(msg.ReadRegisters, nAddress, nAddress + 7);
                m_sModelName = strValue.Trim();

                // Process the flow rate
                nAddress = ModbusConvert.PlcAddressToZeroBasedAddress(40023);
                // The raw register is scaled by 1/100 for products other than "LPC"; a raw value
                // of 283 becomes 2.83 there, while "LPC" keeps 283.
                fFlowRate = msg.ReadRegisters[nAddress];
                if (!m_sProductName.Equals("LPC"))
                {
                    // add decimal point
                    fFlowRate /= 100f;
                }
                m_fFlowRate = fFlowRate;

                nAddress = ModbusConvert.PlcAddressToZeroBasedAddress(40001);
                // The map version is stored in the message builder here; every version check in
                // this class, including the ones below and in SendInitCommands, depends on this
                // assignment running first.
                m_msgBuilder.ModbusMapVersion = msg.ReadRegisters[nAddress];

                nAddress = ModbusConvert.PlcAddressToZeroBasedAddress(40004);
                m_siFirmwareVersion = msg.ReadRegisters[nAddress].ToString();
                Log(false, false, string.Format("Reg map version {0}, firmware version {1}", m_msgBuilder.ModbusMapVersion, m_siFirmwareVersion));

                // From map version 142 the view multiplier is the register value divided by 100,
                // so 5000 gives 50; SaveData later divides it by 100 again, giving a factor of
                // 0.5. Older maps use 100, a factor of 1.
                if (m_msgBuilder.ModbusMapVersion >= 142)
                {
                    nAddress = 40040;
                    nAddress = ModbusConvert.PlcAddressToZeroBasedAddress(nAddress);
                    fViewMultiplier = msg.ReadRegisters[nAddress] / 100f;
                }
                else
                {
                    fViewMultiplier = 100f;
                }

                // Volume units default to cubic feet per minute; from map version 141 a non-blank
                // two-register unit string replaces the default.
                volumeUnits = UnitTypes.CubicFeetPerMinute;
                if (m_msgBuilder.ModbusMapVersion >= 141)
                {
                    nAddress = ModbusConvert.PlcAddressToZeroBasedAddress(40041);
                    strValue = ExpressConvert.ShortsToStr(msg.ReadRegisters, nAddress, nAddress + 1);
                    strValue = strValue.Trim();
                    if (strValue.Length > 0)
                    {
                        volumeUnits = new Units(strValue);
                    }
                }

                // Reset for each device-info reply so the flag never carries over from a previous
                // instrument; only maps from version 148 can set it.
                m_bAreLocationNamesHalved = false;
                if (m_msgBuilder.ModbusMapVersion >= 148)
                {
                    nAddress = ModbusConvert.PlcAddressToZeroBasedAddress(40050);
                    if ((msg.ReadRegisters[nAddress] & 0x0008) != 0)
                    {
                        m_bAreLocationNamesHalved = true;
                    }
                }

                // Now we have an instrument that we can talk with
                if ((m_sProductName.Equals("VIABLE") == false) && (m_sProductName.Equals("LPC") == false))
                {
                    m_statusContact.DataCollectionErrorOccurred = true;
                    m_statusContact.MeasurementErrorOccurred = false;
                    m_statusContact.DriverMessage = string.Empty;
                    m_statusContact.ErrorMessages.Clear();
                    m_statusContact.ErrorMessages.Add(Strings.DriverStatusNotAnLorledorRac);

                    UpdateDriverStatus();
                    Log(false, true, Strings.LogDriverRTInstrumentNotLorledorRac);
                    OnTimeoutRestart(sender, null);
                    return;
                }

                // A model name containing "hh" in any case and ending in "13" is rejected the same
                // way, with the message that real-time collection is not supported.
                if ((m_sModelName.ToLower().IndexOf("hh") >= 0) && m_sModelName.EndsWith("13"))  // its a hh13
                {
                    m_statusContact.DataCollectionErrorOccurred = true;
                    m_statusContact.MeasurementErrorOccurred = false;
                    m_statusContact.DriverMessage = string.Empty;
                    m_statusContact.ErrorMessages.Clear();
                    m_statusContact.ErrorMessages.Add(Strings.DriverStatusNotSupportRTDataCollection);

                    UpdateDriverStatus();
                    Log(false, true, Strings.LogDriverRTInstrumentNotSupportRealTimeDataCollection);
                    OnTimeoutRestart(sender, null);
                    return;
                }

                nAddress = ModbusConvert.PlcAddressToZeroBasedAddress(40003);
                // The status word is stored as an unsigned 16-bit value, so its high bits do not
                // make the int negative; bit 0x0002 here decides in SendInitCommands whether setup
                // writes are skipped.
                m_DeviceStatus = (ushort)msg.ReadRegisters[nAddress];

                bool bWithPause = m_msgBuilder.ModbusMapVersion >= REG_MAP_VERSION_WITH_PAUSE;

                // Each matching contact config is marked connected, records whether this
                // instrument supports pause, and takes Sampling and Pause from the status word,
                // with Pause false while not sampling.
                foreach (ConfigInstrumentContact cfgContact in InstrumentContactServices.InstrumentContacts)
                {
                    if (cfgContact.ContactID == m_cfgContact.ContactID &&
                        cfgContact.ConnectionType == m_cfgContact.ConnectionType &&
                        cfgContact.ConnectionID == m_cfgContact.ConnectionID &&
                        cfgContact.LocationID == m_cfgContact.LocationID)
                    {
                        cfgContact.NewRACInstrumentWithPause = bWithPause;
                        cfgContact.RACConnected = true;
                        cfgContact.Sampling = (m_DeviceStatus & 0x0002) != 0;
                        if (!cfgContact.Sampling)
                        {
                            cfgContact.Pause = false;
                        }
                        else
                        {
                            cfgContact.Pause = (m_DeviceStatus & 0x0100) != 0;
                        }
                        int nLocationID = cfgContact.LocationID;
                        cfgContact.LocationID = 0;
                        cfgContact.LocationID = nLocationID;
                        RealTimeServices.UpdateDatabase();
                    }
                }

                nAddress = ModbusConvert.PlcAddressToZeroBasedAddress(40024);
                // The buffered record count seeds both m_NumberOfBufferRecords and
                // m_LastRecordCount; SendInitCommands uses it to decide on a buffer download.
                m_NumberOfBufferRecords = msg.ReadRegisters[nAddress];
                m_LastRecordCount = m_NumberOfBufferRecords;

                if (m_cfgContact.DataBufferDownloadEnabled)
                {
                    Log(true, false, string.Format(Strings.LogBufferDLRecordCount, m_NumberOfBufferRecords));
                }

                // An instrument not yet in the database is added with the values read above; if
                // the add fails, startup stops here without SendInitCommands. For a known
                // instrument only a changed firmware version is written back; flow rate, units and
                // view volume are not refreshed.
                cfgInstrument = InstrumentServices.Items.GetItemById(nInstrumentID);
                if (cfgInstrument == null)
                {
                    // the instrument does not exist in our database - add it
                    cfgInstrument = new ConfigInstrument(nInstrumentID, m_sModelName,
                        InstrumentServices.MakeName(m_sModelName),
                        ConfigInstrument.NeverDownloadedDate,
                        fFlowRate, volumeUnits, m_siFirmwareVersion,
                        Strings.CalDueDateNotSupported);

                    cfgInstrument.ViewVolume = fViewMultiplier;
                    if (!InstrumentServices.Items.Add(cfgInstrument))
                    {
                        return;
                    }
                }
                else if (cfgInstrument.FirmwareVersion != m_siFirmwareVersion)
                {
                    // this instrument is in the database. reset the firmware version just in case
                    cfgInstrument.FirmwareVersion = m_siFirmwareVersion;
                    InstrumentServices.Update(cfgInstrument.InstrumentID);
                }

                UpdateDriverStatus();
                // Called last because it reads the map version, halved-names flag, status word and
                // record count set above.
                SendInitCommands();
            }
            catch (Exception ex)
            {
                DiagnosticServices.Log(ex);
            }
        }
        #endregion OnResponseDeviceInfo

        #endregion Event/Delegate Callback Handling

        #region Data Collection
        protected override bool SaveData(short[] arrDataRegs, bool isBuffered, ref DataSetWriter writer, ref bool stopBufferDownload, ref DateTime dtTimeStamp)
        {
            // The location ID is taken from the writer on entry and written back after each
            // settings copy, so every point in this record goes to that location.
            int locationID = writer.LocationID;
            stopBufferDownload = false;

            if (m_cfgContact == null || m_statusContact == null)
            {
                return false;
            }

            try
            {
                //Get device info
                ConfigInstrument cfgInstrument;
                // Returns false, writing nothing, when the instrument is not in the database, the
                // location is unknown, the timestamp is already stored, or a real-time record is
                // not newer than the last start time.
                cfgInstrument = InstrumentServices.Items.GetItemById(m_statusContact.InstrumentID);
                if (cfgInstrument == null)
                {
                    return false;
                }

                int nAddress = ModbusConvert.PlcAddressToZeroBasedAddress(30001);
                int sampleTimeStamp = ExpressConvert.ShortsToInt(arrDataRegs[nAddress], arrDataRegs[nAddress + 1]);
                // The record timestamp combines the registers at 30001 and the one after it, and
                // is converted with IntToDateTime, the counterpart of the DateTimeToInt encoding
                // SendMessage uses for clock writes.
                dtTimeStamp = ExpressConvert.IntToDateTime(sampleTimeStamp);

                nAddress = ModbusConvert.PlcAddressToZeroBasedAddress(30007);
                // The status comes from the register after 30007 truncated to its low byte; the
                // two masks then clear bits 0x10 and 0x20, so a byte of 0x35 becomes 0x25 and then
                // 0x05.
                byte nStatusByte = (byte)arrDataRegs[nAddress + 1];

                //Valid Sample Check -> Write Status to DB
                nStatusByte = (byte)(nStatusByte & 0xEF);
                nStatusByte = (byte)(nStatusByte & 0xDF);
                Status status = new Status(nStatusByte);

                ConfigLocation cfgLocation = LocationServices.Items[writer.LocationID];
                if (cfgLocation == null)
                {
                    return false;
                }

                //Sample Time
                //
                //PlcAddress is always reg - 1; Address is reg # / 2 = Index
                nAddress = ModbusConvert.PlcAddressToZeroBasedAddress(30003);
                // index*2 rounds the address down to an even offset, so the sample time is read
                // from that even register and the one after; for an address of 3 the registers
                // read are 2 and 3.
                int index = nAddress / 2;
                writer.DataType = DataTypes.SampleTime;
                writer.Units = m_inputSampleTime.Units;
                writer.LocationID = locationID;
                // A timestamp already stored for this data type marks the record as a duplicate:
                // nothing is written and stopBufferDownload tells the caller to stop downloading
                // buffered records.
                if (writer.HasDataPoint(dtTimeStamp))
                {
                    stopBufferDownload = true;
                    this.Log(false, false, string.Format(DortaTra.Core.Strings.RTDuplicateDataPoint, dtTimeStamp.ToString()));
                    return false;
                }
                // Real-time records at or before the last recorded start time, compared in UTC,
                // are dropped; buffered records skip this check.
                if (!isBuffered)
                {
                    if (m_LastUTCStartTimeStamp.HasValue)
                    {
                        if (m_LastUTCStartTimeStamp >= dtTimeStamp.ToUniversalTime())
                        {
                            return false;
                        }
                    }
                }

                // The sample time is written first, as a point in the units of m_inputSampleTime,
                // and is reused below for the volume calculation.
                int sampleTime = ExpressConvert.ShortsToInt(arrDataRegs[index * 2], arrDataRegs[index * 2 + 1]);
                DataPoint dataPoint = new DataPoint((double)sampleTime, dtTimeStamp, status);
                writer.WriteDataPoint(dataPoint);

                //process location area count

                double areaCount = 0;

                // DortaTra does not support RAC on LPC-Pro instance (no production usage at all), 
                // LPD3-Pro can run LORLEDOR-RAC sync via Area count but LPC-Pro LiquidSampleVolume is not compatible.
                // (LPD3: 10 LPM, LPC-Pro: 16.6 LPM)
                if (cfgInstrument.FlowRate > float.Epsilon)
                {
                    // The volume is sample time in minutes times flow rate in cubic feet per
                    // minute; with a sample time equal to 2 minutes and a flow of 1.5 the value is
                    // 3.0. "LPC" products also scale by ViewVolume/100, so a ViewVolume of 50
                    // halves it to 1.5.
                    double dGetSampleTimeInMinute = UnitServices.Convert((double)sampleTime, this.m_inputSampleTime.Units, UnitTypes.Minutes);
                    areaCount = dGetSampleTimeInMinute * UnitServices.Convert((double)cfgInstrument.FlowRate, cfgInstrument.FlowRateUnits, UnitTypes.CubicFeetPerMinute);
                    if (m_sProductName.Equals("LPC"))
                    {
                        areaCount *= (cfgInstrument.ViewVolume / 100d);
                    }

                    // Skipped entirely when the instrument has no positive flow rate, so no sample
                    // volume point is written for such instruments.
                    m_inputSampleVolume.CopySettingsTo(writer);
                    writer.LocationID = locationID;
                    dataPoint = new DataPoint(areaCount, dtTimeStamp, status);
                    writer.WriteDataPoint(dataPoint);
                }

                ushort enables = 0xFFFF;
                if (m_msgBuilder.ModbusMapVersion >= 138)
                {
                    nAddress = ModbusConvert.PlcAddressToZeroBasedAddress(30074);
                    enables = (ushort)arrDataRegs[nAddress];
                }

                // Each bit of the types word marks one channel, lowest bit first, as holding a
                // float value; maps below 138 get 0xFFFF, which treats every channel as float.
                ushort types = 0xFFFF;
                if (m_msgBuilder.ModbusMapVersion >= 138)
                {
                    nAddress = ModbusConvert.PlcAddressToZeroBasedAddress(30073);
                    types = (ushort)arrDataRegs[nAddress];
                }

                int nChannelIndex = 0;
                int nStop = ModbusConvert.PlcAddressToZeroBasedAddress(30071);
                // Walks the same 16 register pairs, 30041 to 30071, as OnResponseInit, so channel
                // index n here matches the channel settings filled from the GetDataTypes reply.
                for (nAddress = ModbusConvert.PlcAddressToZeroBasedAddress(30041);
                    nAddress <= nStop;
                    nAddress += 2)
                {
                    // The lowest bit is taken and the word shifted right each pass; with types
                    // 0x0005, channels 0 and 2 are float and the others are not.
                    bool isFloat = (types & 1) == 1;
                    types = (ushort)ExpressConvert.ShiftRightInt(types, 1);

                    // nChannelIndex advances on every pass, enabled or not, so it stays aligned
                    // with the types bit and the register pair.
                    if (m_inputAnalogChannels[nChannelIndex].Enabled)
                    {
                        m_inputAnalogChannels[nChannelIndex].CopySettingsTo(writer);
                        writer.LocationID = locationID;
                        if (isFloat)
                        {
                            // The two registers are combined, their words swapped, and the 32 bits
                            // read as a float value.
                            sampleTime = ExpressConvert.ShortsToInt(arrDataRegs[nAddress], arrDataRegs[nAddress + 1]);
                            //reverse integer values
                            sampleTime = ExpressConvert.SwapWords(sampleTime);
                            //convert to float
                            double dValue = ExpressConvert.IntToFloat(sampleTime);
                            dataPoint = new DataPoint(dValue, dtTimeStamp, status);
                            writer.WriteDataPoint(dataPoint);
                        }
                        else
                        {
                            // An enabled channel whose type bit is clear gets no value; a
                            // Suspended status with the sensor failure message is written at the
                            // record time instead.
                            writer.WriteStatus(DataCollectionState.Suspended, Strings.DataCollectionErrorSensorFailure, dtTimeStamp);
                        }

                    }
                    nChannelIndex++;
                }
            }
            catch (Exception ex)
            {
                DiagnosticServices.Log(ex);
            }

            return true;
        }

        #endregion Data Collection

        #region HandleMessage

        /// <summary>
        ///     Handles driver messages.
        /// </summary>
        /// <param name="msg">Message to handle.</param>
        /// <returns>Returns true if the message was handled; otherwise false.</returns>
        public override bool HandleMessage(DortaTra.DataStructures.Instrumentation.Drivers.DriverMsg msg)
        {
            // Handle the message callback. This first level unpacking allows us to implement a timeout generation as well as
            // a generic error message. We need to do minimal further processing here unless we need to pass a failure
            // message along to the canned failure handler...

            if (msg == null)
            {
                // A null message is reported as not handled.
                return false;
            }

            if (msg is DriverMsgResponseModbusException)
            {
                //no device found for message
                DriverMsgResponseModbusException exception = (DriverMsgResponseModbusException)msg;
                // A Modbus exception reply is turned into a timeout for the same driver, tag and
                // command, so it reaches the timeout delegate queued with that command, usually
                // the restart handler.
                OnTimeout(new DortaTra.DataStructures.Instrumentation.Drivers.DriverMsgTimeout(msg.DriverID, msg.Tag, exception.CommandSent));
                return true;
            }

            return base.HandleMessage(msg);
        }

        /// <summary>
        /// Fills in clock writes when they actually leave the queue rather than when they were
        /// queued, so queue delays do not skew the time written to the instrument. Any exception in
        /// the switch is logged and the message is still passed to the base class to send.
        /// </summary>
        protected override bool SendMessage(DortaTra.DataStructures.Instrumentation.Drivers.DriverMsg msg)
        {
            if (msg == null)
            {
                return false;
            }

            if (msg.Tag == null)
            {
                return false;
            }

            //handle messages that need a timestamp placed inside them
            try
            {
                DriverMsgTagRt tagSent = (DriverMsgTagRt)msg.Tag;

                switch ((LorledorStarModbusMsgCommandID)tagSent.CommandID)
                {
                    case LorledorStarModbusMsgCommandID.SetClockHigh:
                        DriverMsgCommandModbusWriteReg msgReg = (DriverMsgCommandModbusWriteReg)msg;

                        // SetClockHigh takes the current time as one int, stores it in its tag's
                        // Tag field and writes element 1 of the split.
                        int nValue = ExpressConvert.DateTimeToInt(DateTime.Now);
                        tagSent.Tag = nValue;

                        msgReg.WriteValue = ExpressConvert.IntToShorts(nValue)[1];

                        break;

                    case LorledorStarModbusMsgCommandID.SetClockLow:
                        ((DriverMsgCommandModbusWriteReg)msg).WriteValue = ExpressConvert.IntToShorts((int)tagSent.Tag)[0];
                        break;

                }
            }
            catch (Exception ex)
            {
                DiagnosticServices.Log(ex);
            }

            return base.SendMessage(msg);
        }

        #endregion HandleMessage

        #region OnResponseStartSampling

        private void OnResponseStartSampling(object sender, DortaTra.DataStructures.Instrumentation.Drivers.EventArgsDriverMsgResponse e)
        {

            // Handles the status read queued by StartSampling; each guard drops a reply missing
            // the contact config, event, message, command sent or tag.
            if (m_cfgContact == null || e == null)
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

            if (e.Message.CommandSent.Tag == null)
            {
                return;
            }

            try
            {
                DriverMsgTagRt tagSent;
                short[] arrRegs;

                tagSent = (DriverMsgTagRt)e.Message.CommandSent.Tag;

                if (e.Message is DriverMsgResponseModbusReadRegs)
                {
                    arrRegs = ((DriverMsgResponseModbusReadRegs)e.Message).ReadRegisters;
                }
                else
                {
                    arrRegs = null;
                }

                if (tagSent.CommandID == (int)LorledorStarModbusMsgCommandID.GetDeviceStatus)
                {
                    // Sampling and paused: ResumeSamplingRAC goes to the front of the queue.
                    // Sampling and not paused: nothing is sent. Not sampling: InstrumentStart goes
                    // to the front.
                    if ((arrRegs[0] & 0x0002) != 0)    //Sampling
                    {
                        if ((arrRegs[0] & 0x0100) != 0)
                        {
                            //resume sampling
                            LorledorStarModbusMsgCommandID tag = LorledorStarModbusMsgCommandID.ResumeSamplingRAC;
                            QueueMessageToFront(m_msgBuilder.BuildMessage(tag), (int)tag, 0, 2,
                                 1000, null, 
                                 m_delTimeoutRestart);
                            Log(false, false, Strings.LogDriverRTInstrumentResumeSampling);

                        }
                    }
                    else
                    {
                        //start sampling
                        LorledorStarModbusMsgCommandID tag = LorledorStarModbusMsgCommandID.InstrumentStart;
                        QueueMessageToFront(m_msgBuilder.BuildMessage(tag), (int)tag, 0, 2,
                             1000, null, 
                             m_delTimeoutRestart);
                    }
                }

                // The serial-number poll is seeded after any reply reaching this handler, whatever
                // its command; StartInstrumentPoll adds nothing if a poll is queued or was already
                // started.
                StartInstrumentPoll();

            }
            catch (Exception ex)
            {
                DiagnosticServices.Log(ex);
            }
        }

        private void OnResponsePauseSampling(object sender, DortaTra.DataStructures.Instrumentation.Drivers.EventArgsDriverMsgResponse e)
        {

            // Handles the status read queued by PauseSampling, with the same guards as the other
            // response handlers.
            if (m_cfgContact == null || e == null)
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

            if (e.Message.CommandSent.Tag == null)
            {
                return;
            }

            try
            {
                DriverMsgTagRt tagSent;
                short[] arrRegs;

                tagSent = (DriverMsgTagRt)e.Message.CommandSent.Tag;

                if (e.Message is DriverMsgResponseModbusReadRegs)
                {
                    arrRegs = ((DriverMsgResponseModbusReadRegs)e.Message).ReadRegisters;
                }
                else
                {
                    arrRegs = null;
                }

                if (tagSent.CommandID == (int)LorledorStarModbusMsgCommandID.GetDeviceStatus)
                {
                    // PauseRAC is sent only when the instrument is sampling and not yet paused; in
                    // every other state nothing is sent, and unlike the start handler no poll is
                    // seeded.
                    if ((arrRegs[0] & 0x0002) != 0)    //Sampling
                    {
                        if ((arrRegs[0] & 0x0100) == 0)   //Not Paused
                        {
                            //Pause sampling
                            LorledorStarModbusMsgCommandID tag = LorledorStarModbusMsgCommandID.PauseRAC;
                            QueueMessageToFront(m_msgBuilder.BuildMessage(tag), (int)tag, 0, 2,
                                 1000, null, 
                                 m_delTimeoutRestart);
                        }
                    }
                }

            }
            catch (Exception ex)
            {
                DiagnosticServices.Log(ex);
            }
        }

        #endregion OnResponseStartSampling

        /// <summary>
        /// Seeds the serial-number loop that OnResponseRunning keeps going; the default delay of
        /// 15000 ms matches the loop's own interval.
        /// </summary>
        protected override void StartInstrumentPoll(int delay_in_ms=15000)
        {
            bool foundActiveDevicePoll = false;

            // Scans the pending queue for a GetSerialNumber command, so a second poll is not added
            // while one is waiting; every queued message's tag is cast to DriverMsgTagRt.
            foreach (DortaTra.DataStructures.Instrumentation.Drivers.DriverMsg msg in m_qMessages)
            {
                DriverMsgTagRt tagSent = (DriverMsgTagRt)msg.Tag;
                if (tagSent.CommandID == (int)LorledorStarModbusMsgCommandID.GetSerialNumber)
                {
                    foundActiveDevicePoll = true;
                }
            }

            // Both a queued poll and an earlier call since the last SendInitCommands block the new
            // poll; the flag is set before queuing so later calls do nothing.
            if (foundActiveDevicePoll == false && instrumentPollingStarted == false)
            {
                instrumentPollingStarted = true;
                LorledorStarModbusMsgCommandID tag = LorledorStarModbusMsgCommandID.GetSerialNumber;
                QueueMessage(m_msgBuilder.BuildMessage(tag), (int)tag, delay_in_ms, 2, 500, m_delResponseRunning,
                    m_delTimeoutRestart);

            }
        }
    }
}
