/*
 * Runs one Modbus instrument through connecting, configuring, sampling and stopping by queuing
 * commands and reacting to their responses. Start queues a device-info read. Its handler records
 * the map version, product name, instrument ID, buffer record count and the location-name layout,
 * stops unless the product name is "TOC", and then calls SendInitCommands. That method writes
 * clock, delay, hold time and location settings and ends with InstrumentStart, whose response
 * starts a repeating serial-number and device-status poll that fetches a record whenever the
 * new-data bit is set. SaveData turns one record's registers into sample-time, sample-volume and
 * channel points. SendMessage fills the clock registers at send time, and HandleMessage turns
 * Modbus exception replies into timeouts.
 */
using System;
using System.Linq;
using System.Text;
using Instrumentation.Protocols.Lorledor;
using Instrumentation.Protocols.Modbus;
using DortaTra.Database.DataSets;
using DortaTra.Database.Instrumentation.Devices;
using DortaTra.Database.Locations;
using DortaTra.DataStructures.DataSets;
using DortaTra.DataStructures.Instrumentation.Devices;
using DortaTra.DataStructures.Instrumentation.Drivers;
using DortaTra.DataStructures.Locations;
using DortaTra.Instrumentation.Drivers;
using Logging;

namespace Instrumentation.Drivers.Lorledor
{
    /// <summary>
    /// Real-time driver on the Modbus base: it fills the base's channel settings from instrument
    /// replies and overrides Start, Stop, SaveData, HandleMessage and SendMessage to run this
    /// instrument's command sequence.
    /// </summary>
    public class DriverRtLorledorToc : DriverRtModbus
    {
        /// <summary>
        /// Driver parameter read by SendInitCommands; its text is parsed as an int and sent as a
        /// high and a low 16-bit register write.
        /// </summary>
        public const string ParamHoldTimeKey = "hold_time";

        // The default "hold time" value.
        //
        public const int ParamHoldTimeDefault = 0;

        // The minimum "hold time" value.
        //
        public const int ParamHoldTimeMin = 0;

        // The maximum "hold time" value.
        //
        public const int ParamHoldTimeMax = 86399;

        // The name of this parameter.
        //
        public const string ParamSampleTimeKey = "sample_time";

        // The default "sample time" value, in seconds.
        //
        public const int ParamSampleTimeDefault = 360;

        // The minimum "sample time" value, in seconds.
        //
        public const int ParamSampleTimeMin = 30;

        // The maximum "sample time" value, in seconds.
        //
        public const int ParamSampleTimeMax = 86399;

        // The name of this parameter.
        //
        public const string ParamPortableEnableKey = "portable_enable";

        // The default setting for this parameter, 0 = false.
        //
        public const byte ParamPortableEnableDefault = 0;


        /// <summary>
        /// Builds the computed sample-volume input and binds each handler method to a delegate
        /// field once, so every QueueMessage call in this class passes the same delegate instances.
        /// </summary>
        public DriverRtLorledorToc() : base()
        {
            // This input has no register of its own: SaveData fills it from the record's sample
            // time multiplied by the instrument's flow rate.
            m_inputSampleVolume = new InstrumentDataInputSettings();
            m_inputSampleVolume.Enabled = true;
            m_inputSampleVolume.DataType = DataTypes.LiquidSampleVolume;
            m_inputSampleVolume.Units = UnitTypes.Milliliters;
            m_inputSampleVolume.VirtualFlag = true;

            // Set up event handler delegates.
            //
            m_delResponseInit = this.OnResponseInit;
            // Used for InstrumentStart and for the serial-number and device-status polls, so all
            // of them come back to OnResponseRunning.
            m_delResponseRunning = this.OnResponseRunning;
            m_delResponseStopping = this.OnResponseStopping;
            m_delResponseDeviceInfo = this.OnResponseDeviceInfo;
            m_delResponseData = this.OnResponseData;

            // Restart is the timeout path for every start-up and polling command, while Stop uses
            // the stop timeout instead.
            m_delTimeoutRestart = this.OnTimeoutRestart;
            m_delTimeoutStop = this.OnTimeoutStop;

            m_delResponseDataBuffer = this.OnResponseDataBuffer;
            m_delResponseBufferDownload = this.OnResponseBufferDownload;
        }


        public override bool Start()
        {
            // Without driver config, contact config and a message builder no command can be built,
            // so Start fails before the base is started.
            if (m_cfgDriver == null || m_cfgContact == null || m_msgBuilder == null)
            {
                return false;
            }

            if (!base.Start())
            {
                return false;
            }

            // "Portable" flag to determine if stationary profile is stored.
            //
            string s = m_cfgDriver.Parameters.get_Param(ParamPortableEnableKey);
            // An empty parameter means not portable. Any number above 0 enables portable use, and
            // text that is not a number from 0 to 255 makes byte.Parse throw out of Start.
            if (s.Length > 0)
            {
                m_PortableUsage = (byte.Parse(s) > 0);
            }
            else
            {
                m_PortableUsage = false;
            }

            LorledorStarModbusMsgCommandID cmd_id;

            // Get the device's capabilities.
            //
            cmd_id = LorledorStarModbusMsgCommandID.GetDeviceInfo;
            // Only the device-info read is queued here. Its handler calls SendInitCommands, so
            // every later command depends on the map version, product name and buffer count that
            // this reply supplies.
            QueueMessage(m_msgBuilder.BuildMessage(cmd_id), (int)cmd_id, 0, 2, 500, m_delResponseDeviceInfo, m_delTimeoutRestart);

            return true;
        }


        /// <summary>
        /// Queues the configuration sequence in a fixed order. It switches the instrument to remote
        /// mode and stops it before any writes, sends SaveAll after the settings it locks in, and
        /// queues InstrumentStart last, whose reply begins the polling loop in OnResponseRunning.
        /// It must run after OnResponseDeviceInfo, because it reads the map version, the
        /// halved-name flag and the buffer record count that the handler sets.
        /// </summary>
        private void SendInitCommands()
        {
            if (m_cfgDriver == null || m_cfgContact == null || m_msgBuilder == null)
            {
                return;
            }

            LorledorStarModbusMsgCommandID cmd_id;

            cmd_id = LorledorStarModbusMsgCommandID.SetModeRemote;
            // OnResponseInit passes each reply through ResponseInitBase and parses only the
            // GetDataTypes reply, so the other commands that use it get just that base check.
            QueueMessage(m_msgBuilder.BuildMessage(cmd_id), (int)cmd_id, 0, 2, 1000, m_delResponseInit, m_delTimeoutRestart);

            // Stop.
            //
            cmd_id = LorledorStarModbusMsgCommandID.InstrumentStop;
            // No response handler is given: only a timeout has an effect, and it restarts the
            // driver.
            QueueMessage(m_msgBuilder.BuildMessage(cmd_id), (int)cmd_id, 1000, 2, 1000, null, m_delTimeoutRestart);

            cmd_id = LorledorStarModbusMsgCommandID.GetDataEnables;
            QueueMessage(m_msgBuilder.BuildMessage(cmd_id), (int)cmd_id, 500, 2, 500, m_delResponseInit, m_delTimeoutRestart);

            // Get data types.
            //
            cmd_id = LorledorStarModbusMsgCommandID.GetDataTypes;
            // The reply fills the particle and analog channel settings that SaveData later writes
            // through, so it has to come before InstrumentStart.
            QueueMessage(m_msgBuilder.BuildMessage(cmd_id), (int)cmd_id, 0, 2, 500, m_delResponseInit, m_delTimeoutRestart);

            // Get data units.
            //
            cmd_id = LorledorStarModbusMsgCommandID.GetDataUnits;
            QueueMessage(m_msgBuilder.BuildMessage(cmd_id), (int)cmd_id, 0, 2, 500, m_delResponseInit, m_delTimeoutRestart);

            // Set the instrument time.
            //
            cmd_id = LorledorStarModbusMsgCommandID.SetClockHigh;
            // The 0 passed here is replaced in SendMessage by the current time, which is read at
            // send time and not when the message is built.
            QueueMessage(m_msgBuilder.BuildMessage(cmd_id, (short)0), (int)cmd_id, 0, 2, 500, m_delResponseInit, m_delTimeoutRestart);

            cmd_id = LorledorStarModbusMsgCommandID.SetClockLow;
            QueueMessage(m_msgBuilder.BuildMessage(cmd_id, (short)0), (int)cmd_id, 0, 2, 500, null, m_delTimeoutRestart);

            cmd_id = LorledorStarModbusMsgCommandID.SaveClock;
            QueueMessage(m_msgBuilder.BuildMessage(cmd_id), (int)cmd_id, 0, 2, 500, m_delResponseInit, m_delTimeoutRestart);

            // Set the initial delay.
            //
            cmd_id = LorledorStarModbusMsgCommandID.SetInitialDelayHigh;
            // The initial delay is written as 0 in two halves, high word then low word.
            QueueMessage(m_msgBuilder.BuildMessage(cmd_id, (short)0), (int)cmd_id, 0, 2, 500, null, m_delTimeoutRestart);

            cmd_id = LorledorStarModbusMsgCommandID.SetInitialDelayLow;
            QueueMessage(m_msgBuilder.BuildMessage(cmd_id, (short)0), (int)cmd_id, 0, 2, 500, null, m_delTimeoutRestart);

            // Set the hold time.
            //
            string sParamHold = m_cfgDriver.Parameters.get_Param(ParamHoldTimeKey);
            // This Int32.Parse is outside any try, so a missing or non-numeric hold-time parameter
            // throws here and stops the rest of the sequence from being queued.
            m_HoldTime = Int32.Parse(sParamHold);
            cmd_id = LorledorStarModbusMsgCommandID.SetHoldTimeHigh;
            short hold_hw = 0;
            try
            {
                // Index 1 of IntToShorts goes to the High command and index 0 to the Low command.
                // A hold time of 3600 fits in 16 bits, so the high write sends 0 and the low write
                // sends 3600.
                hold_hw = DortaTra.Core.ExpressConvert.IntToShorts(Int32.Parse(sParamHold))[1];
            }
            catch { }
            QueueMessage(m_msgBuilder.BuildMessage(cmd_id, hold_hw), (int)cmd_id, 0, 2, 500, null, m_delTimeoutRestart);

            cmd_id = LorledorStarModbusMsgCommandID.SetHoldTimeLow;
            try
            {
                hold_hw = DortaTra.Core.ExpressConvert.IntToShorts(Int32.Parse(sParamHold))[0];
            }
            catch { }
            QueueMessage(m_msgBuilder.BuildMessage(cmd_id, hold_hw), (int)cmd_id, 0, 2, 500, null, m_delTimeoutRestart);

            // Set sample time to a default value.
            //
            m_SampleTime = ParamSampleTimeDefault;

            // Get the location name count from the instrument and, for a
            // stationary instrument, write the current location name into
            // its slot.
            //
            m_bHasLocNames = false;
            // Location names are only handled on register map 138 or later, a value taken from the
            // device-info reply, and only for location IDs up to 200.
            if (m_msgBuilder.ModbusMapVersion >= 138)
            {
                if (m_cfgContact.LocationID <= 200)
                {
                    cmd_id = LorledorStarModbusMsgCommandID.GetLocationNameCount;
                    QueueMessage(m_msgBuilder.BuildMessage(cmd_id), (int)cmd_id, 0, 2, 500, m_delResponseInit, m_delTimeoutRestart);

                    // Set the number of registers for each text string.
                    //
                    int nNumRegisters = 4;
                    // The halved flag comes from bit 0x0008 of register 40050 on map 148 or later.
                    // It reduces each name slot from 4 registers (8 characters) to 2 (4
                    // characters).
                    if (m_bAreLocationNamesHalved)
                    {
                        nNumRegisters = nNumRegisters / 2;
                    }

                    // Stuff the current location name into the assigned slot on the
                    // instrument.
                    //
                    cmd_id = LorledorStarModbusMsgCommandID.SetLocationName;
                    // The lookup result is checked for null below, so a contact whose location is
                    // not in LocationServices writes no name.
                    ConfigLocation cfgLocationStationary = LocationServices.Items[m_cfgContact.LocationID];
                    // Each location owns a block of nNumRegisters registers starting at 40200. For
                    // example, location 3 with 4 registers gets offset 8 and writes 40208 to
                    // 40211, and when halved gets offset 4 and writes 40204 to 40205.
                    int nTmpMemLocLoc = (m_cfgContact.LocationID - 1) * nNumRegisters;

                    // Portable instruments keep whatever names they hold, and only stationary ones
                    // have their slot overwritten.
                    if ((cfgLocationStationary != null) && (!m_PortableUsage))
                    {
                        for (int i = 0; i <= (nNumRegisters - 1); i++)
                        {
                            // Register i holds characters i*2 and i*2+1 of NameShort packed into
                            // one 16-bit value, so 4 registers carry the first 8 characters.
                            short hw_bytes = DortaTra.Core.ExpressConvert.StrToShorts(cfgLocationStationary.NameShort, i * 2, (i * 2) + 1)[0];
                            // The address depends on the location, so the write is built directly
                            // as a register write. It is still queued under the SetLocationName ID
                            // so that its tag carries that command.
                            var modbusMsgCmd = new DriverMsgCommandModbusWriteReg(this.DriverID, null, (short)m_msgBuilder.DeviceAddress, 40200 + i + nTmpMemLocLoc, hw_bytes);
                            QueueMessage(modbusMsgCmd, (int)cmd_id, 0, 2, 500, null, m_delTimeoutRestart);
                        }
                    }
                }
            }

            // Lock in any and all above changes.
            //
            cmd_id = LorledorStarModbusMsgCommandID.SaveAll;
            QueueMessage(m_msgBuilder.BuildMessage(cmd_id), (int)cmd_id, 0, 2, 500, null, m_delTimeoutRestart);

            // Stash the location ID number in the instrument.
            //
            cmd_id = LorledorStarModbusMsgCommandID.SetLocationNumber;
            // Writes the contact's location ID to the instrument. This comes after SaveAll and is
            // not followed by another save.
            QueueMessage(m_msgBuilder.BuildMessage(cmd_id, (short)m_cfgContact.LocationID), (int)cmd_id, 0, 2, 500, null, m_delTimeoutRestart);

            // Check instrument's location ID number only if
            // portable flag is disabled.
            //
            if (!m_PortableUsage)
            {
                cmd_id = LorledorStarModbusMsgCommandID.GetLocationNumber;
                // For a stationary instrument the location number is read back. OnResponseInit
                // does no parsing for this ID beyond ResponseInitBase.
                QueueMessage(m_msgBuilder.BuildMessage(cmd_id), (int)cmd_id, 0, 2, 500, m_delResponseInit, m_delTimeoutRestart);
            }

            // Set the data pointer to "Latest" (i.e., -1).
            //
            m_RecordIndex = -1;
            cmd_id = LorledorStarModbusMsgCommandID.SetDataIndex;
            // -1 selects the newest record. The same field is passed to BuildMessage and then kept
            // as the driver's record index.
            QueueMessage(m_msgBuilder.BuildMessage(cmd_id, m_RecordIndex), (int)cmd_id, 500, 2, 500, null, m_delTimeoutRestart);

            // If there are records currently in the instrument buffer and
            // buffer download is enabled, start downloading them so that
            // the session doesn't lose data.
            //
            if ((m_NumberOfBufferRecords > 0) && (m_cfgContact.DataBufferDownloadEnabled == true))
            {
                cmd_id = LorledorStarModbusMsgCommandID.GetData;
                // m_NumberOfBufferRecords was read from register 40024 in the device-info reply.
                // The download reply goes to the buffer-download handler, not to the live data
                // handler.
                QueueMessage(m_msgBuilder.BuildMessage(cmd_id), (int)cmd_id, 0, 2, 1000, m_delResponseBufferDownload, m_delTimeoutRestart);
            }

            // Start the instrument.
            //
            cmd_id = LorledorStarModbusMsgCommandID.InstrumentStart;
            // Queued last, so the instrument only starts after every configuration write before
            // it. Its reply enters the running state machine.
            QueueMessage(m_msgBuilder.BuildMessage(cmd_id), (int)cmd_id, 0, 2, 1000, m_delResponseRunning, m_delTimeoutRestart);
        }

        /// <summary>
        /// Calls base.Stop first, then asks the instrument to stop and return to local mode. Both
        /// replies go to OnResponseStopping, and timeouts go to OnTimeoutStop rather than the
        /// restart handler, so a silent device does not restart the driver while it is stopping.
        /// </summary>
        public override void Stop()
        {
            base.Stop();

            if (m_msgBuilder == null)
            {
                // With no message builder nothing can be sent, so the state is set to Stopped at
                // once instead of waiting for a reply.
                UpdateDriverState(DriverState.Stopped);
                return;
            }

            LorledorStarModbusMsgCommandID cmd_id;

            cmd_id = LorledorStarModbusMsgCommandID.InstrumentStop;
            QueueMessage(m_msgBuilder.BuildMessage(cmd_id), (int)cmd_id, 0, 2, 500, m_delResponseStopping, m_delTimeoutStop);

            cmd_id = LorledorStarModbusMsgCommandID.SetModeLocal;
            QueueMessage(m_msgBuilder.BuildMessage(cmd_id), (int)cmd_id, 1000, 2, 500, m_delResponseStopping, m_delTimeoutStop);
        }


        /// <summary>
        /// Shared reply handler for the configuration commands. After the ResponseInitBase gate it
        /// parses only the GetDataTypes reply, and any exception is logged instead of thrown to the
        /// caller.
        /// </summary>
        private void OnResponseInit(object sender, EventArgsDriverMsgResponse e)
        {
            if (ResponseInitBase(sender, e) == false)
            {
                return;
            }

            try
            {
                DriverMsgTagRt msgTag = (DriverMsgTagRt)e.Message.CommandSent.Tag;
                DriverMsgResponseModbusReadRegs response_modbus = null;
                short[] arrRegs = null;

                // Replies that are not register reads leave arrRegs null, and only the
                // GetDataTypes branch below reads it.
                if (e.Message is DriverMsgResponseModbusReadRegs)
                {
                    response_modbus = (DriverMsgResponseModbusReadRegs)e.Message;
                    arrRegs = response_modbus.ReadRegisters;
                }

				// Extract measurement types.
				//
                if (msgTag.CommandID == (int)LorledorStarModbusMsgCommandID.GetDataTypes)
                {
                    string sPt;
                    double DiameterCutSize;
                    int start;
                    int finish;

                    int nIndex = 0;
                    // Registers 30009 to 30039 taken two at a time give 16 labels, ((30039 -
                    // 30009) / 2) + 1, which fill channel indexes 0 to 15.
                    start  = ModbusConvert.PlcAddressToZeroBasedAddress(30009);
                    finish = ModbusConvert.PlcAddressToZeroBasedAddress(30039);
                    for (; start <= finish; start += 2)
                    {
                        sPt = DortaTra.Core.ExpressConvert.ShortsToStr(arrRegs, start, start + 1);
                        // A particle-count label yields its cut size as a float. The product name
                        // "LPC" selects liquid types and any other name selects airborne types. A
                        // label that is not a particle count disables both the cumulative and the
                        // normalized channel at that index.
                        if (DataType.IsParticleCount(sPt) == true)
                        {
                            DiameterCutSize = DortaTra.Core.ExpressConvert.StringToFloat(sPt, true);
                            if (m_sProductName.Equals("LPC") == true)
                            {
                                m_inputCumulativeParticleChannels[nIndex].DataType = DataType.CreateLiquidParticleCountType(DiameterCutSize);
                                m_inputCumulativeNormalizedParticleChannels[nIndex].DataType = DataType.CreateLiquidNormalizedParticleCountType(DiameterCutSize);
                            }
                            else
                            {
                                m_inputCumulativeParticleChannels[nIndex].DataType = DataType.CreateAirborneParticleCountType(DiameterCutSize);
                                m_inputCumulativeNormalizedParticleChannels[nIndex].DataType = DataType.CreateAirborneNormalizedParticleCountType(DiameterCutSize);
                            }
                        }
                        else
                        {
                            m_inputCumulativeParticleChannels[nIndex].Enabled = false;
                            m_inputCumulativeParticleChannels[nIndex].DataType = DataTypes.None;
                            m_inputCumulativeNormalizedParticleChannels[nIndex].Enabled = false;
                            m_inputCumulativeNormalizedParticleChannels[nIndex].DataType = DataTypes.None;
                        }

                        nIndex++;
                    }


                    nIndex = 0;
                    // Registers 30041 to 30071 give 16 analog labels, the same block and order
                    // that SaveData reads values from, so nIndex here matches the channel index
                    // there.
                    start  = ModbusConvert.PlcAddressToZeroBasedAddress(30041);
                    finish = ModbusConvert.PlcAddressToZeroBasedAddress(30071);
                    for (; start <= finish; nIndex++, start += 2)
                    {
                        string sType = DortaTra.Core.ExpressConvert.ShortsToStr(arrRegs, start, start + 1);
                        m_inputAnalogChannels[nIndex].DataType = new DataType(sType);
                        // Instrument channels are numbered from 1, so index 0 is channel 1.
                        m_inputAnalogChannels[nIndex].InstrumentChannel = (short)(nIndex + 1);
                        // A channel with no type or a type that cannot be selected is disabled. A
                        // calibration-reference channel stays enabled but gets channel 0.
                        if ((m_inputAnalogChannels[nIndex].DataType.Equals(DataTypes.None)) || (m_inputAnalogChannels[nIndex].DataType.IsSelectable() == false))
                        {
                            m_inputAnalogChannels[nIndex].Enabled = false;
                        }
                        else if (m_inputAnalogChannels[nIndex].DataType.Equals(DataTypes.CalibrationReference))
                        {
                            m_inputAnalogChannels[nIndex].InstrumentChannel = 0;  // Override from what the instrument says.
                        }
                    }
                } // end of getting data types.
            }
            catch (Exception ex)
            {
                DiagnosticServices.Log(ex);
            }
        }

        /// <summary>
        /// State machine for the running phase, keyed by the command ID in the reply's tag.
        /// InstrumentStart marks the driver running, GetSerialNumber checks that the same
        /// instrument is attached, and GetDeviceStatus checks the run and new-data bits and queues
        /// the next poll. Any other command ID restarts through Start.
        /// </summary>
        private void OnResponseRunning(object sender, EventArgsDriverMsgResponse e)
        {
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
                DriverMsgTagRt msgTag = (DriverMsgTagRt)e.Message.CommandSent.Tag;
                LorledorStarModbusMsgCommandID cmd_id;
                DriverMsgResponseModbusReadRegs response_modbus = null;
                short[] arrRegs = null;

                if (e.Message is DriverMsgResponseModbusReadRegs)
                {
                    response_modbus = (DriverMsgResponseModbusReadRegs)e.Message;
                    arrRegs = response_modbus.ReadRegisters;
                }

                switch ((LorledorStarModbusMsgCommandID)msgTag.CommandID)
                {
                    case LorledorStarModbusMsgCommandID.InstrumentStart:
                        // The instrument is started when its own start command is acknowledged,
                        // and the polling below begins from here.
                        UpdateDriverState(DriverState.Running);

                        Log(true, false, DortaTra.Core.Strings.LogDriverRTInstrumentStarted);

                        if (m_statusContact != null)
                        {
                            m_statusContact.DriverMessage = DortaTra.Core.Strings.DriverStatusSampling;
                            UpdateDriverStatus();
                        }

                        m_LastRealTimeDataCheck = DateTime.Now;
                        // When buffer download is on and the instrument holds records, the oldest
                        // record is cached first and the buffer download follows. Otherwise
                        // polling starts at once with a serial-number read.
                        if ((m_cfgContact.DataBufferDownloadEnabled == true) && (m_NumberOfBufferRecords > 0))
                        {
                            // The download time base and the list of collected records are reset
                            // before each download pass.
                            m_BufferFirstRecordTime = DateTime.Now;
                            m_BufferArrayList.Clear();

                            // Set the record index in the instrument to the oldest
                            // record point, so that the start time can be
                            // determined.
                            // Bufer download, as well a the SaveData method follows this.
                            //
                            CacheOldestRecord();
                        }
                        else
                        {
                            cmd_id = LorledorStarModbusMsgCommandID.GetSerialNumber;
                            // Queued with 15000 as its third argument, where the commands
                            // elsewhere in this class pass 0, 500 or 1000. The GetDeviceStatus
                            // case queues it again the same way, so the poll repeats.
                            QueueMessage(m_msgBuilder.BuildMessage(cmd_id), (int)cmd_id, 15000, 2, 500, m_delResponseRunning, m_delTimeoutRestart);
                        }
                        break;

                    case LorledorStarModbusMsgCommandID.GetSerialNumber:
                        // The serial number comes from two registers and is compared with the ID
                        // saved from device info. A different value means another instrument is
                        // attached, so Start runs the whole sequence again.
                        if (m_statusContact.InstrumentID == DortaTra.Core.ExpressConvert.ShortsToInt(arrRegs[0], arrRegs[1]))
                        {
                            cmd_id = LorledorStarModbusMsgCommandID.GetDeviceStatus;
                            QueueMessage(m_msgBuilder.BuildMessage(cmd_id), (int)cmd_id, 0, 2, 500, m_delResponseRunning, m_delTimeoutRestart);
                        }
                        else
                        {
                            Log(true, true, DortaTra.Core.Strings.LogDriverRTNewInstrumentDetected);
                            Start();
                        }
                        break;

                    case LorledorStarModbusMsgCommandID.GetDeviceStatus:
                        // Test whether the Run Status bit is set.
                        //
                        if ((arrRegs[0] & 0x0001) == 0)
                        {
                            // Bit 0x0001 clear means the instrument is not running. The driver
                            // reports a data-collection error and restarts, and the break skips
                            // the next poll because Start queues its own commands.
                            m_statusContact.DataCollectionErrorOccurred = true;
                            m_statusContact.MeasurementErrorOccurred = false;
                            m_statusContact.ErrorMessages.Clear();
                            m_statusContact.ErrorMessages.Add(DortaTra.Core.Strings.LogDriverRTInstrumentNotRunning);
                            UpdateDriverStatus();

                            Log(true, true, DortaTra.Core.Strings.LogDriverRTInstrumentNotRunning);
                            Start();
                            break;  // exit out
                        }
                        else
                        {
                            // Test whether the instrument has new data.
                            // 
                            if ((arrRegs[0] & 0x0004) != 0)
                            {
                                // Bit 0x0004 is only tested when bit 0x0001 is set. A status of
                                // 0x0005 fetches a record, while 0x0004 alone leads to a restart.
                                DiagnosticServices.LogDebug(string.Format("Location {0} - New Data Flag set, retrieving latest record.", InstrumentContactConfig.LocationID));

                                cmd_id = LorledorStarModbusMsgCommandID.GetData;
                                // The record is handled by the data reply handler, which is
                                // separate from this state machine.
                                QueueMessage(m_msgBuilder.BuildMessage(cmd_id), (int)cmd_id, 0, 2, 1000, m_delResponseData, m_delTimeoutRestart);

                                // Update instrument clock.
                                //
                                if (m_bUpdateClock)
                                {
                                    // When clock updating is requested, the instrument is stopped,
                                    // given the current time and saved, then started again. The
                                    // restart has no reply handler, so only a timeout has an
                                    // effect.
                                    DiagnosticServices.LogInfo(string.Format("Location {0} - Attempting to update instrument clock.", InstrumentContactConfig.LocationID));

                                    cmd_id = LorledorStarModbusMsgCommandID.InstrumentStop;
                                    QueueMessage(m_msgBuilder.BuildMessage(cmd_id), (int)cmd_id, 0, 2, 500, m_delResponseStopping, m_delTimeoutRestart);

                                    cmd_id = LorledorStarModbusMsgCommandID.SetClockHigh;
                                    QueueMessage(m_msgBuilder.BuildMessage(cmd_id, (short)0), (int)cmd_id, 0, 2, 500, m_delResponseInit, m_delTimeoutRestart);

                                    cmd_id = LorledorStarModbusMsgCommandID.SetClockLow;
                                    QueueMessage(m_msgBuilder.BuildMessage(cmd_id, (short)0), (int)cmd_id, 0, 2, 500, null, m_delTimeoutRestart);

                                    cmd_id = LorledorStarModbusMsgCommandID.SaveClock;
                                    QueueMessage(m_msgBuilder.BuildMessage(cmd_id), (int)cmd_id, 0, 2, 500, m_delResponseInit, m_delTimeoutRestart);

                                    cmd_id = LorledorStarModbusMsgCommandID.InstrumentStart;
                                    QueueMessage(m_msgBuilder.BuildMessage(cmd_id), (int)cmd_id, 0, 2, 1000, null, m_delTimeoutRestart);
                                }
                            }
                            // The serial-number poll is queued again after every running status
                            // check, which keeps the loop going until a restart or Stop.
                            cmd_id = LorledorStarModbusMsgCommandID.GetSerialNumber;
                            QueueMessage(m_msgBuilder.BuildMessage(cmd_id), (int)cmd_id, 15000, 2, 500, m_delResponseRunning, m_delTimeoutRestart);
                        }
                        break;

                    default:
                        // An unexpected command ID in a running reply starts the whole sequence
                        // again.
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
        /// Parses the device-info registers, stores identity and capabilities in fields that later
        /// steps read, and ends by calling SendInitCommands. The offsets assume the read begins at
        /// 40001: 40001 map version, 40004 firmware, 40005-40006 ID, 40007-40014 name, 40015-40022
        /// model, 40023 flow rate, 40024 record count, 40026 location, 40040 volume factor,
        /// 40041-40042 units, 40050 flags.
        /// </summary>
        private void OnResponseDeviceInfo(object sender, EventArgsDriverMsgResponse e)
        {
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
                DriverMsgResponseModbusReadRegs message = (DriverMsgResponseModbusReadRegs)e.Message;

                if (message.ReadRegisters == null)
                {
                    return;
                }
                if (message.ReadRegisters.Length == 0)
                {
                    return;
                }

                int nInstrumentID;
                string sName;
                string sModel;
                Units InstrumentUnits;
                float fFlowRate;
                float fVolumeFactor;
                int start;

                start = ModbusConvert.PlcAddressToZeroBasedAddress(40005);
                // The instrument ID is recorded before the product check, so the serial-number
                // poll compares against it.
                nInstrumentID = DortaTra.Core.ExpressConvert.ShortsToInt(message.ReadRegisters[start], message.ReadRegisters[start + 1]);
                m_statusContact.InstrumentID = nInstrumentID;

                start = ModbusConvert.PlcAddressToZeroBasedAddress(40007);
                sName = DortaTra.Core.ExpressConvert.ShortsToStr(message.ReadRegisters, start, start + 7);
                // The name is upper-cased and trimmed, so the "LPC" and "TOC" comparisons match
                // regardless of case or padding.
                m_sProductName = sName.ToUpper().Trim();

                start = ModbusConvert.PlcAddressToZeroBasedAddress(40015);
                sModel = DortaTra.Core.ExpressConvert.ShortsToStr(message.ReadRegisters, start, start + 7);
                m_sModelName = sModel.Trim();

                start = ModbusConvert.PlcAddressToZeroBasedAddress(40023);
                // The flow rate is one raw register. For any product other than "LPC" it is
                // divided by 100, so a raw 250 becomes 2.5.
                fFlowRate = message.ReadRegisters[start];
                // Flow rates of products other than the LPC use a 100x divisor.
                if (!m_sProductName.Equals("LPC"))
                {
                    fFlowRate = fFlowRate / 100f;
                }
                m_fFlowRate = fFlowRate;

                // Map version determines the location and variability of some Modbus registers
                // that went into effect with each revision. Use with caution!
                //
                start = ModbusConvert.PlcAddressToZeroBasedAddress(40001);
                // The map version is stored in the message builder. SendInitCommands and SaveData
                // read it there to choose which registers exist.
                m_msgBuilder.ModbusMapVersion = message.ReadRegisters[start];

                start = ModbusConvert.PlcAddressToZeroBasedAddress(40004);
                m_siFirmwareVersion = message.ReadRegisters[start].ToString();

                // Volume factor.
                // 
                if (m_msgBuilder.ModbusMapVersion >= 142)
                {
                    start = 40040;
                    start = ModbusConvert.PlcAddressToZeroBasedAddress(start);
                    // From map 142 onward the factor is the raw value divided by 100, so 10000
                    // gives 100. Older maps use 100, which SaveData's ViewVolume / 100 turns into
                    // a multiplier of 1.
                    fVolumeFactor = message.ReadRegisters[start] / 100f;
                }
                else
                {
                    fVolumeFactor = 100f;
                }

                // Units.
                //
                InstrumentUnits = UnitTypes.MillilitersPerMinute;
                // Units come from a two-register string on map 141 or later. A blank string keeps
                // the millilitres-per-minute default.
                if (m_msgBuilder.ModbusMapVersion >= 141)
                {
                    start = ModbusConvert.PlcAddressToZeroBasedAddress(40041);
                    string sUnits = DortaTra.Core.ExpressConvert.ShortsToStr(message.ReadRegisters, start, start + 1);
                    sUnits = sUnits.Trim();
                    if (sUnits.Length > 0)
                    {
                        InstrumentUnits = new Units(sUnits);
                    }
                }

                // Half location names.
                //
                m_bAreLocationNamesHalved = false;
                if (m_msgBuilder.ModbusMapVersion >= 148)
                {
                    start = ModbusConvert.PlcAddressToZeroBasedAddress(40050);
                    if ((message.ReadRegisters[start] & 0x0008) != 0)
                    {
                        m_bAreLocationNamesHalved = true;
                    }
                }

                // Make sure this is a LORLEDOR TOC product.
                //
                if (m_sProductName.Equals("TOC") == false)
                {
                    // This check comes after the map version and the halved flag are set but
                    // before the buffer count and the database work. A product name other than
                    // "TOC" reports the error and calls the restart handler directly with a null
                    // argument, so SendInitCommands is not reached.
                    m_statusContact.DataCollectionErrorOccurred = true;
                    m_statusContact.MeasurementErrorOccurred = false;
                    m_statusContact.DriverMessage = string.Empty;
                    m_statusContact.ErrorMessages.Clear();
                    m_statusContact.ErrorMessages.Add(DortaTra.Core.Strings.DriverStatusNotAnLorledorToc);
                    UpdateDriverStatus();

                    Log(false, true, DortaTra.Core.Strings.LogDriverRTInstrumentNotLorledorToc);
                    this.OnTimeoutRestart(sender, null);
                    return;
                }

                // Update the number of records in the instrument buffer.
                //
                start = ModbusConvert.PlcAddressToZeroBasedAddress(40024);
                // Both the current and the last record count start from this reading.
                // SendInitCommands and the InstrumentStart case use it to choose between
                // downloading the buffer and polling.
                m_NumberOfBufferRecords = message.ReadRegisters[start];
                m_LastRecordCount = m_NumberOfBufferRecords;

                if (m_cfgContact.DataBufferDownloadEnabled == true)
                {
                    Log(true, false, string.Format(DortaTra.Core.Strings.LogBufferDLRecordCount, m_NumberOfBufferRecords));
                }


                // Check instrument location versus location lock.
                //
                if (m_PortableUsage == true)
                {
                    // A portable instrument carries its own location in register 40026. The
                    // contact is moved to it, and when that happens the log shows the new ID, then
                    // the previous one.
                    start = ModbusConvert.PlcAddressToZeroBasedAddress(40026);
                    int nCurrentLocation = m_cfgContact.LocationID;
                    int nInstrumentLocation = message.ReadRegisters[start];
                    if (UpdateInstrumentContactLocation(nInstrumentLocation) == true)
                    {
                        Log(true, false, string.Format(DortaTra.Core.Strings.DriverRTChangedToPortableLocation, m_cfgContact.LocationID, nCurrentLocation));
                    }
                }


                // Do some database maintenance on this instrument.
                //
                ConfigInstrument cfgInstrument = InstrumentServices.Items.GetItemById(nInstrumentID);
                // The first contact with an unknown instrument adds it to the database with the
                // values read above. If the add fails, the method returns before SendInitCommands,
                // so no start-up commands are queued.
                if (cfgInstrument == null)
                {
                    cfgInstrument = new ConfigInstrument(nInstrumentID,
                                                            m_sModelName,
                                                            InstrumentServices.MakeName(m_sModelName),
                                                            ConfigInstrument.NeverDownloadedDate,
                                                            fFlowRate,
                                                            InstrumentUnits,
                                                            m_siFirmwareVersion,
                                                            DortaTra.Core.Strings.CalDueDateNotSupported);
                    if (cfgInstrument == null)
                    {
                        return;
                    }
                    cfgInstrument.ViewVolume = fVolumeFactor;

                    if (InstrumentServices.Items.Add(cfgInstrument) == false)
                    {
                        return;
                    }
                }
                else if (cfgInstrument.FirmwareVersion != m_siFirmwareVersion)
                {
                    // Only the firmware version is refreshed for a known instrument. Flow rate,
                    // units and volume factor keep their stored values, and SaveData uses those
                    // stored values.
                    cfgInstrument.FirmwareVersion = m_siFirmwareVersion;
                    InstrumentServices.Update(cfgInstrument.InstrumentID);
                }

                UpdateDriverStatus();

                m_BufferDownloadDelay = 5000;

                // Finally, send the initial set of commands.
                //
                SendInitCommands();
            }
            catch (Exception ex)
            {
                DiagnosticServices.Log(ex);
            }
        }

        /// <summary>
        /// Converts one record's registers into data points: the sample time, the computed sample
        /// volume, then each enabled analog channel. It returns false when the record is not stored
        /// (missing config, instrument or location, a duplicate time stamp, or a live record no
        /// newer than the last start) and true otherwise, including after an exception has been
        /// caught and logged. stopBufferDownload is set only for a duplicate.
        /// </summary>
        protected override bool SaveData(short[] arrDataRegs, 
                                         bool isBuffered,
                                         ref DortaTra.Database.DataSets.DataSetWriter writer, 
                                         ref bool stopBufferDownload, 
                                         ref DateTime dtTimeStamp)
        {
            ConfigInstrument cfgInstrument;
            Status status;
            double fNumerator;
            int nIndex;
            ushort usPresences;
            byte bySystemStatus;
            bool isActive;
            DataPoint measurement;
            // The location is kept here because each CopySettingsTo call below is followed by
            // assigning it to the writer again.
            int locId = writer.LocationID;
            stopBufferDownload = false;

            if (m_cfgContact == null || m_statusContact == null)
            {
                return (false);
            }

            try
            {
                // Get the instrument properties based on its ID.
                //
                cfgInstrument = InstrumentServices.Items.GetItemById(m_statusContact.InstrumentID);
                if (cfgInstrument == null)
                {
                    return (false);
                }

                // Extract the time stamp of the data set.
                //
                nIndex = ModbusConvert.PlcAddressToZeroBasedAddress(30001);
                // The record time is the 32-bit value in 30001-30002 converted to a DateTime. It
                // stamps every point and status this call writes.
                int nPointTime = DortaTra.Core.ExpressConvert.ShortsToInt(arrDataRegs[nIndex], arrDataRegs[nIndex + 1]);
                dtTimeStamp = DortaTra.Core.ExpressConvert.IntToDateTime(nPointTime);


                // Extract system and overall status bits.
                //
                nIndex = ModbusConvert.PlcAddressToZeroBasedAddress(30007);  // Above LSB.
                // The cast keeps only the low byte of the register after 30007.
                bySystemStatus = (byte)arrDataRegs[nIndex + 1];

                nIndex = ModbusConvert.PlcAddressToZeroBasedAddress(30005);
				// Bits 16 and 32 are cleared before the status is built. For example, 0x35 becomes
				// 0x25 and then 0x05.
				bySystemStatus &= (255 - 16);			  // 'No location set'.
                bySystemStatus &= (255 - 32);             // 'Low light
                status = new Status(bySystemStatus);


                // Make sure the location to store this data to exists.
                //
                ConfigLocation cfgLocation = LocationServices.Items[writer.LocationID];
                if (cfgLocation == null)
                {
                    return false;
                }


                // Get the sampling time interval.
                //
                nIndex = ModbusConvert.PlcAddressToZeroBasedAddress(30003);
                // nStartIndex * 2 below gives nIndex back when nIndex is even, and one less when
                // it is odd.
                int nStartIndex = nIndex / 2;

                writer.DataType = DataTypes.SampleTime;
                writer.Units = m_inputSampleTime.Units;
                writer.LocationID = locId;
                // A point already stored at this time on the sample-time series marks a duplicate.
                // That ends the buffer download, since nothing newer than stored data is expected
                // further on.
                if (writer.HasDataPoint(dtTimeStamp) == true)
                {
                    stopBufferDownload = true;

                    this.Log(false, false, string.Format(DortaTra.Core.Strings.RTDuplicateDataPoint, dtTimeStamp.ToString()));

                    return (false);
                }
                // Live (non-buffered) records at or before the last recorded UTC start time are
                // dropped without ending any download.
                if (isBuffered == false && m_LastUTCStartTimeStamp != null && m_LastUTCStartTimeStamp >= dtTimeStamp.ToUniversalTime())
                {
                    return (false);
                }

                // The sample time in 30003-30004 is written as its own point and is also the time
                // that the sampled volume is computed from.
                nPointTime = DortaTra.Core.ExpressConvert.ShortsToInt(arrDataRegs[(nStartIndex * 2) + 0], arrDataRegs[(nStartIndex * 2) + 1]);
                measurement = new DataPoint(nPointTime, dtTimeStamp, status);
				writer.WriteDataPoint(measurement);

				// Calculate the total sampled volume.
                //
                double fSampledVolume = 0;
                // The sampled volume is written only when a non-zero flow rate is configured. For
                // example, a 360 s sample at 10 mL/min gives 6 min × 10 = 60 mL.
                if (cfgInstrument.FlowRate > float.Epsilon)
                {
                    fNumerator = UnitServices.Convert(nPointTime, this.m_inputSampleTime.Units, UnitTypes.Minutes);
                    fSampledVolume = fNumerator * UnitServices.Convert(cfgInstrument.FlowRate, cfgInstrument.FlowRateUnits, UnitTypes.MillilitersPerMinute);

                    // For an LPC, scale by the stored volume factor.
                    if (m_sProductName.Equals("LPC"))
                    {
                        // For "LPC" the volume is scaled by ViewVolume / 100, so 60 mL with a
                        // stored factor of 50 becomes 30 mL.
                        fSampledVolume = fSampledVolume * ((cfgInstrument.ViewVolume) / 100d);
                    }
                    
                    // Log this as Liquid Sample Volume.
                    //
                    m_inputSampleVolume.CopySettingsTo(writer);
                    writer.LocationID = locId;
                    measurement = new DataPoint(fSampledVolume, dtTimeStamp, status);
                    writer.WriteDataPoint(measurement);
                }

                // 0xFFFF marks all 16 channels present on maps before 138, which have no presence
                // register. From 138 onward, bit n of register 30073 marks channel n.
                ushort presences = 0xFFFF;
                if (m_msgBuilder.ModbusMapVersion >= 138)
                {
                    // Results for "Bits For Size Presence Status".
                    //
                    nIndex = ModbusConvert.PlcAddressToZeroBasedAddress(30073);
                    presences = (ushort)arrDataRegs[nIndex];
                }

                // Results of Detector Data
                //
                nIndex = 0;
                // Reads the same 16 register pairs as OnResponseInit, so nIndex lines up with the
                // channel settings made there. The presence bit is shifted before the Enabled
                // test, so disabled channels still use up their bit; with 0x0005, channels 0 and 2
                // are present and channel 1 is not.
                for (int i = ModbusConvert.PlcAddressToZeroBasedAddress(30041), finish = ModbusConvert.PlcAddressToZeroBasedAddress(30071); i <= finish; i += 2)
                {
                    isActive = (presences & 0x1) == 1; 
                    presences = (ushort)DortaTra.Core.ExpressConvert.ShiftRightInt(presences, 1);

                    if (m_inputAnalogChannels[nIndex].Enabled == true)
                    {
                        m_inputAnalogChannels[nIndex].CopySettingsTo(writer);
                        writer.LocationID = locId;
                        if (isActive == true)
                        {
                            // The two registers are joined, their words are swapped, and the
                            // 32-bit result is converted to a float value.
                            nPointTime = DortaTra.Core.ExpressConvert.ShortsToInt(arrDataRegs[i], arrDataRegs[i + 1]);

                            // Swap the high and low words.
                            //
                            nPointTime = DortaTra.Core.ExpressConvert.SwapWords(nPointTime);

                            fNumerator = DortaTra.Core.ExpressConvert.IntToFloat(nPointTime);

                            measurement = new DataPoint(fNumerator, dtTimeStamp, status);
                            // An absent channel writes a stopped status at the same time stamp
                            // instead of a value, so the series has an entry for every record.
                            writer.WriteDataPoint(measurement);
                        }
                        else
                        {
                            // Log a sensor failure status, so there is no gaps in the data,
                            // which Excel will represent as a straight line.
                            //
                            writer.WriteStatus(DataCollectionState.Stopped, DortaTra.Core.Strings.DataCollectionErrorSensorFailure, dtTimeStamp);
                        }
                    }

                    nIndex++;
                }
            }
            catch (Exception ex)
            {
                DiagnosticServices.Log(ex);
            }
            // Exceptions are logged and still return true, so a failed parse does not stop the
            // caller's processing.
            return (true);
        }

        /// <summary>
        /// Override to handle Modbus exceptions returned by devices in response to our commands,
        /// so that the driver can handle them without stopping.
        /// </summary>
        /// <param name="msg">Reference to the driver message object.</param>
        /// <returns>True if message handled, false otherwise.</returns>
        public override bool HandleMessage(DriverMsg msg)
        {
            if (msg == null)
            {
                return false;
            }
            if (msg is DriverMsgResponseModbusException)
            {
                DriverMsgResponseModbusException resultException = (DriverMsgResponseModbusException)msg;
                // The timeout is built from the exception's sent command, so the timeout handler
                // that command was queued with (restart or stop) runs, just as if the device had
                // not answered.
                this.OnTimeout(new DriverMsgTimeout(msg.DriverID, msg.Tag, resultException.CommandSent));
                return true;
            }

            return base.HandleMessage(msg);
        }


        /// <summary>
        /// Fills in the clock registers just before sending, so the time written is taken when the
        /// message leaves and not when it was queued. Any cast failure is logged and the message is
        /// still passed to the base send.
        /// </summary>
        protected override bool SendMessage(DriverMsg msg)
        {
            if (msg == null)
            {
                return false;
            }
            if (msg.Tag == null)
            {
                return false;
            }

            try
            {
                // A tag that is not DriverMsgTagRt throws here; the catch logs it and the message
                // is still sent unchanged.
                DriverMsgTagRt tag = (DriverMsgTagRt)msg.Tag;
                switch ((LorledorStarModbusMsgCommandID)tag.CommandID)
                {
                    case LorledorStarModbusMsgCommandID.SetClockHigh:
                        DriverMsgCommandModbusWriteReg msgWriteClockHigh = (DriverMsgCommandModbusWriteReg)msg;

                        // Any value that's passed in is ignored. The system clock time is instead
                        // applied at this point in the send process.
                        //
                        tag.Tag = DortaTra.Core.ExpressConvert.DateTimeToInt(DateTime.Now);
                        // The whole time value is kept in the tag and its high word, index 1, is
                        // written. SetClockLow reads its own tag's Tag and writes the low word,
                        // index 0.
                        msgWriteClockHigh.WriteValue = DortaTra.Core.ExpressConvert.IntToShorts((int)tag.Tag)[1];
                        break;

                    case LorledorStarModbusMsgCommandID.SetClockLow:
                        DriverMsgCommandModbusWriteReg msgWriteClockLow = (DriverMsgCommandModbusWriteReg)msg;
                        msgWriteClockLow.WriteValue = DortaTra.Core.ExpressConvert.IntToShorts((int)tag.Tag)[0];
                        break;
                }
            }
            catch (Exception ex)
            {
                DiagnosticServices.Log(ex);
            }

            // Send message to driver.
            //
            return base.SendMessage(msg);
        }
    }
}
