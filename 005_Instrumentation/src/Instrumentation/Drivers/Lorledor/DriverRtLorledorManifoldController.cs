/*
 * Drives a manifold controller over Modbus: it identifies the device, configures channel inputs
 * from the device's register tables, keeps the device sampling and polled, and writes each
 * record's values under the location mapped to the manifold position that produced it. Control
 * runs as a chain of queued commands whose replies land in delegate handlers: Start queues a
 * device-info read, OnResponseDeviceInfo checks the product and calls SendInitCommands,
 * OnResponseInit consumes each setup reply, and the InstrumentStart reply hands over to
 * OnResponseRunning, which keeps re-queuing serial-number and status reads. SaveData, overridden
 * from the base driver, turns one record's registers into data points. Shared state includes the
 * position sequence, which Start clears and the setup replies fill, the latched manifold error
 * flag, and one Summation object per position, built during setup and refreshed on each saved
 * record.
 */
using DortaTra.DataStructures.Instrumentation.Drivers;
using DortaTra.DataStructures.DataSets;
using Instrumentation.Protocols.Lorledor;
using DortaTra.DataStructures.Instrumentation.Devices;
using Instrumentation.Protocols.Modbus;
using DortaTra.Instrumentation.Drivers;
using DortaTra.Core;
using DortaTra.Database.Instrumentation.Devices;
using DortaTra.Database.DataSets;
using DortaTra.Database.Locations;
using DortaTra.Database;
using DortaTra.Database.Properties;
using System;
using Logging;
using Bribelio.Core.Collections;

namespace Instrumentation.Drivers.Lorledor
{
    /// <summary>
    /// Extends the Modbus real-time driver, reusing its message queue, timeout handling, buffer
    /// state and channel input arrays, while supplying the controller's own command sequence,
    /// response handlers and per-position data routing.
    /// </summary>
    public class DriverRtLorledorManifoldController : DriverRtModbus
    {
        /// <summary>
        /// Driver parameter key naming the location for a position; {0:00} pads to two digits, so
        /// position 5 reads the parameter position_05_location.
        /// </summary>
        public const string ParamPositionLocationFormatKey = "position_{0:00}_location";

        /// <summary>
        /// Highest manifold position that gets its own Summation slot; positions are used as direct
        /// array indexes from 1 up to this value.
        /// </summary>
        public const int MaxManifoldPosition = 32;

        /// <summary>
        /// Latched when a device status reply has the bit with value 8 set; SaveData consumes it
        /// once, marking the next saved record and clearing the flag.
        /// </summary>
        private bool m_bManifoldError = false;
        /// <summary>
        /// Input for the manifold position data set; its location is filled from the contact config
        /// on the GetDataEnables reply, and SaveData writes the raw position number through it.
        /// </summary>
        private InstrumentDataInputSettings m_inputManifoldPosition;
        /// <summary>
        /// Manifold positions in the order the device reports them, built from the
        /// GetManifoldSequence reads; a trailing 0 marks the end while reading and is removed on
        /// the GetDataUnits reply. Repeated positions are kept here and only collapsed when
        /// InitDataStatuses sorts them.
        /// </summary>
        private System.Collections.Generic.List<int> m_colManifoldPositionSequence;
        /// <summary>
        /// Sized MaxManifoldPosition + 1 so a position number indexes it directly; slot 0 is never
        /// filled, and every slot stays null until the GetDataTypes reply has been processed.
        /// </summary>
        protected Summation[] m_SummationObjPerManifoldPos = new Summation[MaxManifoldPosition + 1];

        /// <summary>
        /// Binds the handler delegates that the QueueMessage calls pass as response and timeout
        /// callbacks, so they are in place before Start queues anything.
        /// </summary>
        public DriverRtLorledorManifoldController() : base()
        {
            // The manifold position input is enabled from construction; only its location is set
            // later.
            m_inputManifoldPosition = new InstrumentDataInputSettings();
            m_inputManifoldPosition.Enabled = true;
            m_inputManifoldPosition.DataType = DataTypes.ManifoldPosition;

            m_delResponseInit = OnResponseInit;
            m_delResponseRunning = OnResponseRunning;
            m_delResponseStopping = OnResponseStopping;
            m_delResponseDeviceInfo = OnResponseDeviceInfo;
            m_delResponseData = OnResponseData;
            m_delTimeoutRestart = OnTimeoutRestart;
            m_delTimeoutStop = OnTimeoutStop;
            m_delResponseDataBuffer = OnResponseDataBuffer;
            m_delResponseBufferDownload = OnResponseBufferDownload;

            m_colManifoldPositionSequence = new System.Collections.Generic.List<int>();
        }

        /// <summary>
        /// Returns false without queueing anything if the contact config or message builder is
        /// missing or the base start fails. Otherwise it resets the position sequence so a restart
        /// rebuilds it from scratch, and queues only the device-info read; everything else follows
        /// from that reply.
        /// </summary>
        public override bool Start()
        {
            if (m_cfgContact == null || m_msgBuilder == null)
                return false;

            if (base.Start() == false)
                return false;

            m_colManifoldPositionSequence.Clear();

            LorledorStarModbusMsgCommandID iCommandID = LorledorStarModbusMsgCommandID.GetDeviceInfo;
            // The reply goes to OnResponseDeviceInfo; a timeout goes to the restart handler, which
            // leads back here.
            QueueMessage(m_msgBuilder.BuildMessage(iCommandID), (int)iCommandID, 0, 2, 500, m_delResponseDeviceInfo, m_delTimeoutRestart);

            return true;
        }

        /// <summary>
        /// Queues the whole setup sequence in one pass; the replies that carry a handler are
        /// processed by OnResponseInit, and the final InstrumentStart reply goes to
        /// OnResponseRunning. Does nothing if the driver config, contact config or builder is
        /// missing. The order matters: the three sequence reads must be answered before
        /// GetDataUnits, whose reply strips the terminating 0.
        /// </summary>
        private void SendInitCommands()
        {
            if (m_cfgDriver == null || m_cfgContact == null || m_msgBuilder == null)
                return;

            LorledorStarModbusMsgCommandID iCommandID = LorledorStarModbusMsgCommandID.SetModeRemote;
            // Remote mode comes first, then a stop; the stop's reply has no handler, only the
            // restart timeout.
            QueueMessage(m_msgBuilder.BuildMessage(iCommandID), (int)iCommandID, 0, 2, 1000, m_delResponseInit, m_delTimeoutRestart);

            iCommandID = LorledorStarModbusMsgCommandID.InstrumentStop;
            QueueMessage(m_msgBuilder.BuildMessage(iCommandID), (int)iCommandID, 500, 2, 1000, null, m_delTimeoutRestart);

            iCommandID = LorledorStarModbusMsgCommandID.GetManifoldSequence;
            // Three register reads share the GetManifoldSequence ID and together cover 46001 to
            // 46256 (100 + 100 + 56 registers); OnResponseInit appends each block until it meets a
            // 0.
            DriverMsgCommandModbusReadRegs objMessage = new DriverMsgCommandModbusReadRegs(this.DriverID, null, (short)m_msgBuilder.DeviceAddress, 46001, 100);
            QueueMessage(objMessage, (int)iCommandID, 500, 2, 1000, m_delResponseInit, m_delTimeoutRestart);

            objMessage = new DriverMsgCommandModbusReadRegs(this.DriverID, null, (short)m_msgBuilder.DeviceAddress, 46101, 100);
            QueueMessage(objMessage, (int)iCommandID, 0, 2, 1000, m_delResponseInit, m_delTimeoutRestart);

            objMessage = new DriverMsgCommandModbusReadRegs(this.DriverID, null, (short)m_msgBuilder.DeviceAddress, 46201, 56);
            QueueMessage(objMessage, (int)iCommandID, 0, 2, 1000, m_delResponseInit, m_delTimeoutRestart);

            iCommandID = LorledorStarModbusMsgCommandID.GetDataEnables;
            // Enables, types and units are read next; their replies drive the location, channel
            // setup and sequence cleanup cases of OnResponseInit.
            QueueMessage(m_msgBuilder.BuildMessage(iCommandID), (int)iCommandID, 0, 2, 500, m_delResponseInit, m_delTimeoutRestart);

            iCommandID = LorledorStarModbusMsgCommandID.GetDataTypes;
            QueueMessage(m_msgBuilder.BuildMessage(iCommandID), (int)iCommandID, 0, 2, 500, m_delResponseInit, m_delTimeoutRestart);

            iCommandID = LorledorStarModbusMsgCommandID.GetDataUnits;
            QueueMessage(m_msgBuilder.BuildMessage(iCommandID), (int)iCommandID, 0, 2, 500, m_delResponseInit, m_delTimeoutRestart);

            iCommandID = LorledorStarModbusMsgCommandID.SetClockHigh;
            // The 0 written here is a placeholder: SendMessage overwrites the write value when the
            // message is actually sent, so the device receives the send time.
            QueueMessage(m_msgBuilder.BuildMessage(iCommandID, (short)0), (int)iCommandID, 0, 2, 500, m_delResponseInit, m_delTimeoutRestart);

            iCommandID = LorledorStarModbusMsgCommandID.SetClockLow;
            QueueMessage(m_msgBuilder.BuildMessage(iCommandID, (short)0), (int)iCommandID, 0, 2, 500, null, m_delTimeoutRestart);

            iCommandID = LorledorStarModbusMsgCommandID.SaveClock;
            QueueMessage(m_msgBuilder.BuildMessage(iCommandID), (int)iCommandID, 0, 2, 500, m_delResponseInit, m_delTimeoutRestart);

            // Sampling defaults for this session, set before the data index write, which sends
            // m_RecordIndex (-1).
            m_HoldTime = 0;
            m_SampleTime = 60;
            m_RecordIndex = -1;

            iCommandID = LorledorStarModbusMsgCommandID.SetDataIndex;
            QueueMessage(m_msgBuilder.BuildMessage(iCommandID, m_RecordIndex), (int)iCommandID, 0, 2, 500, null, m_delTimeoutRestart);

            // Buffered records are fetched only when the device reported some (register 40024,
            // read in OnResponseDeviceInfo) and the contact allows buffer download.
            if (m_NumberOfBufferRecords > 0 && m_cfgContact.DataBufferDownloadEnabled == true)
            {
                iCommandID = LorledorStarModbusMsgCommandID.GetData;
                QueueMessage(m_msgBuilder.BuildMessage(iCommandID), (int)iCommandID, 0, 2, 1000, m_delResponseBufferDownload, m_delTimeoutRestart);
            }

            iCommandID = LorledorStarModbusMsgCommandID.InstrumentStart;
            // Last setup step; its reply in OnResponseRunning switches the driver to Running.
            QueueMessage(m_msgBuilder.BuildMessage(iCommandID), (int)iCommandID, 0, 2, 1000, m_delResponseRunning, m_delTimeoutRestart);
        }

        /// <summary>
        /// Stops the base first, then asks the device to stop and return to local mode; replies go
        /// to the stopping handler and timeouts to the stop handler. Without a builder no commands
        /// can be built, so the state is set to Stopped directly.
        /// </summary>
        public override void Stop()
        {
            base.Stop();

            if (m_msgBuilder == null)
            {
                UpdateDriverState(DriverState.Stopped);
                return;
            }

            LorledorStarModbusMsgCommandID iCommandID = LorledorStarModbusMsgCommandID.InstrumentStop;
            QueueMessage(m_msgBuilder.BuildMessage(iCommandID), (int)iCommandID, 0, 2, 500, m_delResponseStopping, m_delTimeoutStop);

            iCommandID = LorledorStarModbusMsgCommandID.SetModeLocal;
            QueueMessage(m_msgBuilder.BuildMessage(iCommandID), (int)iCommandID, 500, 2, 500, m_delResponseStopping, m_delTimeoutStop);

        }

        /// <summary>
        /// Handles setup replies by the command ID in the sent message's tag; replies for
        /// SetModeRemote, SetClockHigh and SaveClock pass the base check and match no case. Any
        /// exception is logged and swallowed, so a bad reply leaves whatever state was already
        /// updated.
        /// </summary>
        private void OnResponseInit(object sender, EventArgsDriverMsgResponse e)
        {
            double fParticleSize, fPreviousParticleSize = 0;
            int j, iEnd, iStop, iIndex, iPreviousIndex = -1, iTemp;
            string sData, szNewVoDensity;
            double dblDensity = 0.0;
            InstrumentDataInputSettings objInput;
            LorledorStarModbusMsgCommandID iCommandID;

            if (ResponseInitBase(sender, e) == false)
                return;

            try
            {
                // The command ID read from the tag is what tells apart the replies that share this
                // handler.
                DriverMsgTagRt objTag = (DriverMsgTagRt)e.Message.CommandSent.Tag;
                iCommandID = (LorledorStarModbusMsgCommandID)objTag.CommandID;

                var objMessage = e.Message as DriverMsgResponseModbusReadRegs;
                // Only register-read replies carry registers; any other reply type gives null
                // here.
                short[] arrShorts = objMessage != null ? objMessage.ReadRegisters : null;
                switch (iCommandID)
                {
                    case LorledorStarModbusMsgCommandID.GetManifoldSequence:
                        {
                            // Appends only while the list is empty or its last entry is not the 0
                            // terminator, so once a block holds a 0 the later sequence reads are
                            // ignored. Example: a first block 4, 2, 9, 0, … gives [4, 2, 9, 0] and
                            // the next two blocks add nothing.
                            iEnd = m_colManifoldPositionSequence.Count - 1;
                            if (m_colManifoldPositionSequence.Count <= 0 || m_colManifoldPositionSequence[iEnd] != 0)
                            {
                                for (j = 0; j <= arrShorts.Length - 1; j++)
                                {
                                    int iPosition = (int)arrShorts[j];
                                    m_colManifoldPositionSequence.Add(iPosition);
                                    // The terminator itself is stored; the GetDataUnits case
                                    // removes it.
                                    if (iPosition == 0)
                                        break;
                                }
                            }

                            break;
                        }
                case LorledorStarModbusMsgCommandID.GetDataEnables:
                    {
                        // Configure manifold settings
                        m_inputManifoldPosition.LocationID = m_cfgContact.LocationID;

                        break;
                    }
                case LorledorStarModbusMsgCommandID.GetDataTypes:
                    {
                        // Cumulative Particle Counts
                        iPreviousIndex = -1;
                        // Pairs each sized channel with the previous one: a channel's mass uses
                        // its own size and the next valid size, so it is only set once that next
                        // size is known.
                        fPreviousParticleSize = 0;
                        // Counts the channels carrying a valid particle size; the total sizes each
                        // Summation object built at the end of this case.
                        iTemp = 0;
                        // The density property is turned into a string here and parsed back for
                        // each mass; if parsing fails, 2.5 is used.
                        szNewVoDensity = PropertyManager.Get("particle_density", 2.5).ToString();
                        dblDensity = 0.0;

                        iEnd = 0;

                        // Walks the particle type table two registers per channel; iEnd is the
                        // channel index and advances on every step, enabled or not, so channel N
                        // always maps to the Nth register pair.
                        iIndex = ModbusConvert.PlcAddressToZeroBasedAddress(30009);
                        iStop = ModbusConvert.PlcAddressToZeroBasedAddress(30039);
                        while (iIndex <= iStop)
                        {
                            // Channels already disabled are left untouched; an enabled channel
                            // whose two-register type string is not a particle count is disabled
                            // together with its normalized, differential, mass and summation
                            // companions.
                            if (m_inputCumulativeParticleChannels[iEnd].Enabled)
                            {
                                sData = ExpressConvert.ShortsToStr(arrShorts, iIndex, iIndex + 1);
                                if (DataType.IsParticleCount(sData))
                                {
                                    iTemp++;

                                    // The size parsed from the type string names all five data
                                    // types of this channel.
                                    fParticleSize = ExpressConvert.StringToFloat(sData, true);
                                    objInput = m_inputCumulativeParticleChannels[iEnd];
                                    objInput.DataType = DataType.CreateAirborneParticleCountType(fParticleSize);
                                    objInput = m_inputCumulativeNormalizedParticleChannels[iEnd];
                                    objInput.DataType = DataType.CreateAirborneNormalizedParticleCountType(fParticleSize);
                                    objInput = m_inputDifferentialParticleChannels[iEnd];
                                    objInput.DataType = DataType.CreateDifferentialParticleCountType(fParticleSize);
                                    objInput = m_inputSummationParticleChannels[iEnd];
                                    objInput.DataType = DataType.CreateSummationParticleCountType(fParticleSize);
                                    objInput = m_inputIAQMassConcentrationChannels[iEnd];
                                    objInput.DataType = DataType.CreateIAQMassConcentrationType(fParticleSize);

                                    // Example: sizes 0.3, 0.5 and 1.0 on channels 0 to 2 give
                                    // channel 0 the 0.3 to 0.5 mass and channel 1 the 0.5 to 1.0
                                    // mass; channel 2 is set after the loop.
                                    if (iPreviousIndex > -1)
                                    {
                                        m_ParticleMass[iPreviousIndex] = double.TryParse(szNewVoDensity, out dblDensity) ? Math.CalcParticleMass(fPreviousParticleSize, fParticleSize, dblDensity) : Math.CalcParticleMass(fPreviousParticleSize, fParticleSize, 2.5);

                                        iPreviousIndex = iEnd;
                                        fPreviousParticleSize = fParticleSize;
                                    }
                                    else
                                    {
                                        iPreviousIndex = iEnd;
                                        fPreviousParticleSize = fParticleSize;
                                    }
                                }
                                else
                                {
                                    objInput = m_inputCumulativeParticleChannels[iEnd];
                                    objInput.Enabled = false;
                                    objInput.DataType = DataTypes.None;
                                    objInput = m_inputCumulativeNormalizedParticleChannels[iEnd];
                                    objInput.Enabled = false;
                                    objInput.DataType = DataTypes.None;
                                    objInput = m_inputDifferentialParticleChannels[iEnd];
                                    objInput.Enabled = false;
                                    objInput.DataType = DataTypes.None;
                                    objInput = m_inputIAQMassConcentrationChannels[iEnd];
                                    objInput.Enabled = false;
                                    objInput.DataType = DataTypes.None;
                                    objInput = m_inputSummationParticleChannels[iEnd];
                                    objInput.Enabled = false;
                                    objInput.DataType = DataTypes.None;
                                }
                            }

                            iEnd++;

                            iIndex += 2;
                        }

                        // Set particle mass remaining after last particle size
                        if (iPreviousIndex > -1)
                        {
                            // Runs only when at least one channel had a valid size; the last sized
                            // channel gets 0 as its upper size.
                            m_ParticleMass[iPreviousIndex] = double.TryParse(szNewVoDensity, out dblDensity) ? Math.CalcParticleMass(fPreviousParticleSize, 0, dblDensity) : Math.CalcParticleMass(fPreviousParticleSize, 0, 2.5);
                        }

                        // Analog Channels
                        iEnd = 0;
                        // Analog types come from the next table; each channel number is its index
                        // plus one, except calibration reference and vacuum, which get channel 0.
                        // Types that are None or not selectable disable the channel, and nothing
                        // here re-enables a channel.
                        iIndex = ModbusConvert.PlcAddressToZeroBasedAddress(30041);
                        iStop = ModbusConvert.PlcAddressToZeroBasedAddress(30071);
                        while (iIndex <= iStop)
                        {
                            sData = ExpressConvert.ShortsToStr(arrShorts, iIndex, iIndex + 1);
                            objInput = m_inputAnalogChannels[iEnd];
                            objInput.DataType = new DataType(sData);
                            objInput.InstrumentChannel = (short)(iEnd + 1);
                            if (objInput.DataType.Equals(DataTypes.None) || !objInput.DataType.IsSelectable())
                                objInput.Enabled = false;
                            else if (objInput.DataType.Equals(DataTypes.CalibrationReference) || objInput.DataType.Equals(DataTypes.Vacuum))
                                objInput.InstrumentChannel = 0;

                            iEnd++;

                            iIndex += 2;
                        }

                        // Summation settings come from properties: rolling by default, volume 1,
                        // in cubic feet unless the volume unit property holds another unit type
                        // ID.
                        Summation.SummationType objSumType = (Summation.SummationType)Eval.IIf(PropertyManager.Get("summation_method_rolling", true), (short)Summation.SummationType.Rolling, (short)Summation.SummationType.Block);
                        double dblSummationVolume = PropertyManager.Get("summation_volume", 1d);
                        int iVolumeTypeID = (int)UnitTypeID.FeetCubed;
                        iVolumeTypeID = PropertyManager.Get("summation_volume_unit", iVolumeTypeID);
                        var objSummationUnits = new DortaTra.DataStructures.DataSets.Units(UnitServices.TypeIDToTypeString((UnitTypeID)iVolumeTypeID));

                        // Every position from 1 to 32 gets a fresh Summation, so a repeated
                        // GetDataTypes reply discards any running sums.
                        for (int iManPos = 1; iManPos <= MaxManifoldPosition; iManPos++)
                            m_SummationObjPerManifoldPos[iManPos] = new Summation(objSumType, iTemp, dblSummationVolume, objSummationUnits);
                        break;
                    }
                case LorledorStarModbusMsgCommandID.GetDataUnits:
                    {
                        // Removes the 0 terminator left by the sequence reads; a sequence with no
                        // 0 in its 256 registers is kept whole.
                        if (m_colManifoldPositionSequence.Count > 0)
                        {
                            iEnd = m_colManifoldPositionSequence.Count - 1;
                            if (m_colManifoldPositionSequence[iEnd] == 0)
                                m_colManifoldPositionSequence.RemoveAt(iEnd);
                        }
                        break;
                    }
                }
            }
            catch (Exception ex)
            {
                DiagnosticServices.Log(ex);
            }
        }

        /// <summary>
        /// Runs the polling loop once the device has started; each reply queues the next read, so
        /// the loop continues only while replies keep arriving, and timeouts go to the restart
        /// handler. Unknown command IDs restart the driver.
        /// </summary>
        private void OnResponseRunning(object sender, EventArgsDriverMsgResponse e)
        {
            if (m_cfgContact == null || e == null)
                return;

            if (e.Message == null)
                return;

            if (e.Message.CommandSent == null)
                return;

            if (e.Message.CommandSent.Tag == null)
                return;

            try
            {
                DriverMsgTagRt objTag = (DriverMsgTagRt)e.Message.CommandSent.Tag;

                DriverMsgResponseModbusReadRegs objMessage = e.Message as DriverMsgResponseModbusReadRegs;
                short[] arrShorts = objMessage != null ? objMessage.ReadRegisters : null;

                LorledorStarModbusMsgCommandID iCommandID = (LorledorStarModbusMsgCommandID)objTag.CommandID;
                switch (iCommandID)
                {
                    case LorledorStarModbusMsgCommandID.InstrumentStart:
                        {
                            UpdateDriverState(DriverState.Running);

                            this.Log(true, false, Strings.LogDriverRTInstrumentStarted);
                            m_LastRealTimeDataCheck = DateTime.Now;

                            // In buffer mode the buffer state is reset and the oldest record
                            // cached, and the polling reads are not queued here.
                            if (m_cfgContact.DataBufferDownloadEnabled && m_NumberOfBufferRecords > 0)
                            {
                                m_BufferFirstRecordTime = DateTime.Now;
                                m_BufferArrayList.Clear();
                                CacheOldestRecord();
                            }
                            else
                            {
                                iCommandID = LorledorStarModbusMsgCommandID.GetLocationNumber;
                                // Queues the location and serial-number reads that open the
                                // polling cycle.
                                QueueMessage(m_msgBuilder.BuildMessage(iCommandID), (int)iCommandID, 1000, 2, 500, m_delResponseRunning, m_delTimeoutRestart);

                                iCommandID = LorledorStarModbusMsgCommandID.GetSerialNumber;
                                QueueMessage(m_msgBuilder.BuildMessage(iCommandID), (int)iCommandID, 15000, 2, 500, m_delResponseRunning, m_delTimeoutRestart);
                            }

                            break;
                        }
                    case LorledorStarModbusMsgCommandID.GetLocationNumber:
                        {
                            if (m_statusContact != null)
                            {
                                string sMessage = Strings.DriverStatusSamplingFromManifoldPositionX;
                                // The position is shown with two digits, e.g. 3 becomes "03".
                                sMessage = string.Format(sMessage, arrShorts[0].ToString("00"));
                                m_statusContact.DriverMessage = sMessage;

                                UpdateDriverStatus();
                            }

                            break;
                        }
                    case LorledorStarModbusMsgCommandID.GetSerialNumber:
                        {
                            // The serial number must match the one read at identification; a
                            // mismatch is logged as a new instrument and the driver restarts from
                            // Start.
                            if (m_statusContact.InstrumentID == ExpressConvert.ShortsToInt(arrShorts[0], arrShorts[1]))
                            {
                                iCommandID = LorledorStarModbusMsgCommandID.GetDeviceStatus;
                                QueueMessage(m_msgBuilder.BuildMessage(iCommandID), (int)iCommandID, 0, 2, 500, m_delResponseRunning, m_delTimeoutRestart);
                            }
                            else
                            {
                                this.Log(true, true, Strings.LogDriverRTNewInstrumentDetected);
                                Start();
                            }

                            break;
                        }
                    case LorledorStarModbusMsgCommandID.GetDeviceStatus:
                        {
                            // Manifold Error
                            if (m_bManifoldError == false && (arrShorts[0] & 8) != 0)
                            {
                                // Stays set until SaveData stamps the next record with it, so an
                                // error seen between records still reaches the data.
                                m_bManifoldError = true;
                            }

                            // A clear bit with value 1 is treated as the device not running: the
                            // status shows a data-collection error and the driver restarts, with
                            // no further polling queued here.
                            if ((arrShorts[0] & 1) == 0)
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
                                // Check flags
                                if ((arrShorts[0] & 4) != 0)
                                {
                                    // The bit with value 4 set: fetch the latest record (reply to
                                    // OnResponseData) and refresh the displayed position.
                                    DiagnosticServices.LogDebug(string.Format("Location {0} - New Data Flag set, retrieving latest record.", InstrumentContactConfig.LocationID));

                                    iCommandID = LorledorStarModbusMsgCommandID.GetData;
                                    QueueMessage(m_msgBuilder.BuildMessage(iCommandID), (int)iCommandID, 0, 2, 1000, m_delResponseData, m_delTimeoutRestart);

                                    iCommandID = LorledorStarModbusMsgCommandID.GetLocationNumber;
                                    QueueMessage(m_msgBuilder.BuildMessage(iCommandID), (int)iCommandID, 1000, 2, 500, m_delResponseRunning, m_delTimeoutRestart);

                                    // A pending clock update stops the device, writes the current
                                    // time in two halves (filled in by SendMessage), saves it and
                                    // restarts sampling.
                                    if (m_bUpdateClock)
                                    {
                                        DiagnosticServices.LogInfo(string.Format("Location {0} - Attempting to update instrument clock.", InstrumentContactConfig.LocationID));
                                        iCommandID = LorledorStarModbusMsgCommandID.InstrumentStop;
                                        QueueMessage(m_msgBuilder.BuildMessage(iCommandID), (int)iCommandID, 0, 2, 500, m_delResponseStopping, m_delTimeoutRestart);

                                        iCommandID = LorledorStarModbusMsgCommandID.SetClockHigh;
                                        QueueMessage(m_msgBuilder.BuildMessage(iCommandID, (short)0), (int)iCommandID, 0, 2, 500, m_delResponseInit, m_delTimeoutRestart);

                                        iCommandID = LorledorStarModbusMsgCommandID.SetClockLow;
                                        QueueMessage(m_msgBuilder.BuildMessage(iCommandID, (short)0), (int)iCommandID, 0, 2, 500, null, m_delTimeoutRestart);

                                        iCommandID = LorledorStarModbusMsgCommandID.SaveClock;
                                        QueueMessage(m_msgBuilder.BuildMessage(iCommandID), (int)iCommandID, 0, 2, 500, m_delResponseInit, m_delTimeoutRestart);

                                        iCommandID = LorledorStarModbusMsgCommandID.InstrumentStart;
                                        QueueMessage(m_msgBuilder.BuildMessage(iCommandID), (int)iCommandID, 0, 2, 1000, null, m_delTimeoutRestart);
                                    }
                                }

                                // Re-queued on every running status, which keeps the serial,
                                // status, serial cycle going.
                                iCommandID = LorledorStarModbusMsgCommandID.GetSerialNumber;
                                QueueMessage(m_msgBuilder.BuildMessage(iCommandID), (int)iCommandID, 15000, 2, 500, m_delResponseRunning, m_delTimeoutRestart);
                            }

                            break;
                        }
                    default:
                        {
                            // Replies with any other command ID restart the driver.
                            Start();

                            break;
                        }
                }
            }
            catch (Exception ex)
            {
                DiagnosticServices.Log(ex);
            }
        }

        /// <summary>
        /// Decodes the identification block, rejects devices whose product name is not CONTROLLER
        /// or UMC (case-insensitive), registers or updates the instrument record, then starts the
        /// setup sequence. Returns quietly on missing config or message or an empty register array.
        /// </summary>
        private void OnResponseDeviceInfo(object sender, EventArgsDriverMsgResponse e)
        {
            if (m_cfgContact == null || e == null)
                return;

            if (e.Message == null)
                return;

            try
            {
                DriverMsgResponseModbusReadRegs objMessage = e.Message as DriverMsgResponseModbusReadRegs;
                short[] arrShorts = objMessage.ReadRegisters;
                if (arrShorts == null)
                    return;

                if (arrShorts.Length == 0)
                    return;

                int iIndex, iTemp;
                string sTemp;
                float fFlowRate;
                ConfigInstrument objInstrument;
                var defaultFlowRateUnits = DortaTra.DataStructures.DataSets.UnitTypes.CubicFeetPerMinute;

                int iAddress = ModbusConvert.PlcAddressToZeroBasedAddress(40005);
                int iAddress2 = ModbusConvert.PlcAddressToZeroBasedAddress(40006);
                // Serial number as a 32-bit value from two registers; it also keys the instrument
                // lookup below.
                iTemp = ExpressConvert.ShortsToInt(arrShorts[iAddress], arrShorts[iAddress2]);
                m_statusContact.InstrumentID = iTemp;

                iAddress = ModbusConvert.PlcAddressToZeroBasedAddress(40007);
                // Product and model names are eight-register strings, trimmed.
                sTemp = ExpressConvert.ShortsToStr(arrShorts, iAddress, iAddress + 7);
                m_sProductName = sTemp.Trim();

                iAddress = ModbusConvert.PlcAddressToZeroBasedAddress(40015);
                sTemp = ExpressConvert.ShortsToStr(arrShorts, iAddress, iAddress + 7);
                m_sModelName = sTemp.Trim();

                iAddress = ModbusConvert.PlcAddressToZeroBasedAddress(40023);
                // Flow rate is stored in hundredths: a raw 150 gives 1.5.
                fFlowRate = arrShorts[iAddress] / 100.0f;
                m_fFlowRate = fFlowRate;

                iIndex = ModbusConvert.PlcAddressToZeroBasedAddress(40001);
                // The map version gates later reads: flow units from 141 here, and channel
                // validity registers from 138 in SaveData.
                m_msgBuilder.ModbusMapVersion = arrShorts[iIndex];

                // Older maps keep the cubic feet per minute default; an empty units string keeps
                // it too.
                if (m_msgBuilder.ModbusMapVersion >= 141)
                {
                    iIndex = ModbusConvert.PlcAddressToZeroBasedAddress(40041);
                    sTemp = ExpressConvert.ShortsToStr(arrShorts, iIndex, iIndex + 1);
                    sTemp = sTemp.Trim();
                    if (sTemp.Length > 0)
                        defaultFlowRateUnits = new DortaTra.DataStructures.DataSets.Units(sTemp);
                }

                // A non-controller is reported as a data-collection error and the driver goes
                // through the restart timeout path instead of setup.
                if (m_sProductName.ToUpper().Equals("CONTROLLER") == false && m_sProductName.ToUpper().Equals("UMC") == false)
                {
                    m_statusContact.DataCollectionErrorOccurred = true;
                    m_statusContact.MeasurementErrorOccurred = false;
                    m_statusContact.DriverMessage = string.Empty;
                    m_statusContact.ErrorMessages.Clear();
                    m_statusContact.ErrorMessages.Add(Strings.DriverStatusNotAManifoldController);

                    UpdateDriverStatus();
                    this.Log(false, true, Strings.LogDriverRTInstrumentNotLorledorManifoldController);

                    OnTimeoutRestart(sender, null);
                    return;
                }

                m_ManifoldController = true;

                iAddress = ModbusConvert.PlcAddressToZeroBasedAddress(40024);
                // Record count on the device; it decides whether SendInitCommands queues a buffer
                // download and is copied to m_LastRecordCount.
                m_NumberOfBufferRecords = arrShorts[iAddress];
                m_LastRecordCount = m_NumberOfBufferRecords;

                if (m_cfgContact.DataBufferDownloadEnabled)
                    this.Log(true, false, string.Format(Strings.LogBufferDLRecordCount, m_NumberOfBufferRecords));

                // An unknown serial number becomes a new instrument record with the device's model
                // and flow rate; if adding it fails, setup is not started. A known instrument only
                // has its firmware version refreshed when it differs.
                objInstrument = InstrumentServices.Items.GetItemById(iTemp);
                if (objInstrument == null)
                {
                    objInstrument = new ConfigInstrument(iTemp, m_sModelName, InstrumentServices.MakeName(m_sModelName), ConfigInstrument.NeverDownloadedDate, fFlowRate, defaultFlowRateUnits, m_siFirmwareVersion, Strings.CalDueDateNotSupported);
                    if (objInstrument == null)
                        return;

                    if (InstrumentServices.Items.Add(objInstrument) == false)
                        return;
                }
                else
                {
                    if (objInstrument.FirmwareVersion != m_siFirmwareVersion)
                    {
                        objInstrument.FirmwareVersion = m_siFirmwareVersion;
                        InstrumentServices.Update(objInstrument.InstrumentID);
                    }
                }

                UpdateDriverStatus();

                // Setup starts only after identification succeeded.
                SendInitCommands();
            }
            catch (Exception ex)
            {
                DiagnosticServices.Log(ex);
            }
        }

        /// <summary>
        /// Converts one record's registers into data points: timestamp, status and position first,
        /// then sample time and volume, particle values with their derived series, and analog
        /// channels. Sampling and particle series go under the location mapped to the record's
        /// position, analog series under the contact's own location. Returns false for records that
        /// are skipped; an exception is logged and the method still returns true.
        /// </summary>
        protected override bool SaveData(short[] arrDataRegs, bool isBuffered, ref DortaTra.Database.DataSets.DataSetWriter writer, ref bool stopBufferDownload, ref DateTime dtTimeStamp)
        {
            ConfigInstrument objInstrument;
            DortaTra.DataStructures.DataSets.Status objStatus;
            double dblTemp, dblFlowRate;
            int iAddress, iData, j, k, iLast, iData2, iPreviousIndex, iPosition, iRemanentLocationID;
            ushort i16Status;
            byte i8Status;
            bool blnHasValue;
            DataPoint objDataPoint;
            int iSummationCount = 0;
            stopBufferDownload = false;

            if (m_cfgContact == null || m_statusContact == null)
                return false;

            try
            {
                objInstrument = InstrumentServices.Items.GetItemById(m_statusContact.InstrumentID);
                if (objInstrument == null)
                    return false;

                iAddress = ModbusConvert.PlcAddressToZeroBasedAddress(30001);
                j = ExpressConvert.ShortsToInt(arrDataRegs[iAddress], arrDataRegs[iAddress + 1]);
                // Record time from two registers, decoded by IntToDateTime.
                dtTimeStamp = ExpressConvert.IntToDateTime(j);

                iAddress = ModbusConvert.PlcAddressToZeroBasedAddress(30007);
                // The status byte is taken from the register after this address.
                i8Status = (byte)arrDataRegs[iAddress + 1];

                iAddress = ModbusConvert.PlcAddressToZeroBasedAddress(30005);
                iPosition = ExpressConvert.ShortsToInt(arrDataRegs[iAddress], arrDataRegs[iAddress + 1]);
                // The record's location comes from the position's driver parameter, or the
                // position number itself if none is set.
                iRemanentLocationID = GetPositionLocationID(iPosition);

                // Clears the bits with values 16 and 32 from the device status before building the
                // record status; the manifold error latch may then add the bit with value 64.
                i8Status &= 239;
                i8Status &= 223;

                if (m_bManifoldError)
                {
                    i8Status |= 64;
                    m_bManifoldError = false;
                }

                objStatus = new DortaTra.DataStructures.DataSets.Status(i8Status);

                // Both the position's location and the writer's current location must exist;
                // otherwise the record is skipped without logging.
                if (LocationServices.Items[iRemanentLocationID] == null)
                    return false; // not an error but can't be saved either.

                if (LocationServices.Items[writer.LocationID] == null)
                    return false; // not an error but can't be saved either.

                writer.LocationID = iRemanentLocationID;
                iAddress = ModbusConvert.PlcAddressToZeroBasedAddress(30003);
                iLast = iAddress / 2;
                // The sample-time series is checked for a point at this timestamp; a duplicate
                // stops any buffer download and skips the record.
                writer.DataType = DataTypes.SampleTime;
                writer.Units = m_inputSampleTime.Units;
                if (writer.HasDataPoint(dtTimeStamp))
                {
                    stopBufferDownload = true;
                    Log(false, false, string.Format(Strings.RTDuplicateDataPoint, dtTimeStamp.ToString()));
                    return false;
                }

                // Live records not newer than the last recorded start time are skipped; buffered
                // records are not checked against it.
                if (!isBuffered && m_LastUTCStartTimeStamp.HasValue && m_LastUTCStartTimeStamp >= dtTimeStamp.ToUniversalTime())
                    return false;

                // iLast * 2 is iAddress rounded down to an even index; the pair read there is the
                // sample time, written as the first data point.
                j = ExpressConvert.ShortsToInt(arrDataRegs[iLast * 2], arrDataRegs[iLast * 2 + 1]);
                objDataPoint = new DataPoint(j, dtTimeStamp, objStatus);
                writer.WriteDataPoint(objDataPoint);

                // dblFlowRate holds the sample volume: minutes of sampling times flow in cubic
                // feet per minute, e.g. 1 minute at 1.0 CFM gives 1.0. It stays 0 when the
                // instrument has no flow rate, which also suppresses the normalized and mass
                // values below.
                dblFlowRate = 0;
                if (objInstrument.FlowRate > System.Single.Epsilon)
                {
                    dblTemp = UnitServices.Convert(j, m_inputSampleTime.Units, DortaTra.DataStructures.DataSets.UnitTypes.Minutes);
                    dblFlowRate = dblTemp * UnitServices.Convert(objInstrument.FlowRate, objInstrument.FlowRateUnits, DortaTra.DataStructures.DataSets.UnitTypes.CubicFeetPerMinute);

                    m_inputSampleVolume.CopySettingsTo(writer);
                    // The location is set again after each CopySettingsTo so every series here is
                    // written under the position's location.
                    writer.LocationID = iRemanentLocationID;

                    objDataPoint = new DataPoint(dblFlowRate, dtTimeStamp, objStatus);
                    writer.WriteDataPoint(objDataPoint);
                }

                m_inputManifoldPosition.CopySettingsTo(writer);

                objDataPoint = new DataPoint((double)iPosition, dtTimeStamp, objStatus);
                writer.WriteDataPoint(objDataPoint);   // end of manifold position data writing

                // Summation settings are read from properties on every record, so property changes
                // take effect without restarting.
                if (m_SummationObjPerManifoldPos?[iPosition] != null)
                {
                    m_SummationObjPerManifoldPos[iPosition].SumType = PropertyManager.Get("summation_method_rolling", true) ? Summation.SummationType.Rolling : Summation.SummationType.Block;
                    m_SummationObjPerManifoldPos[iPosition].VolumeToCheck = PropertyManager.Get("summation_volume", 1d);
                    int iVolumeUnits = PropertyManager.Get("summation_volume_unit", (int)UnitTypeID.FeetCubed);
                    m_SummationObjPerManifoldPos[iPosition].VolumeToCheckUnit = new DortaTra.DataStructures.DataSets.Units(UnitServices.TypeIDToTypeString((UnitTypeID)iVolumeUnits));
                }

                // With map versions below 138 every channel counts as having a value; from 138 a
                // register supplies one validity bit per channel, lowest bit first.
                i16Status = 65535;
                if (m_msgBuilder.ModbusMapVersion >= 138)
                {
                    iAddress = ModbusConvert.PlcAddressToZeroBasedAddress(30074);
                    i16Status = (ushort)arrDataRegs[iAddress];
                }

                iData2 = -1;
                iPreviousIndex = -1;
                iLast = 0;
                j = ModbusConvert.PlcAddressToZeroBasedAddress(30009);
                k = ModbusConvert.PlcAddressToZeroBasedAddress(30039);
                // Bit 0 of the status decides this channel, then the status shifts right for the
                // next, so bits stay aligned even across disabled channels.
                while (j <= k)
                {
                    blnHasValue = (i16Status & 1) == 1;
                    i16Status = (ushort)ExpressConvert.ShiftRightInt(i16Status, 1);
                    if (m_inputCumulativeParticleChannels[iLast].Enabled)
                    {
                        m_inputCumulativeParticleChannels[iLast].CopySettingsTo(writer);
                        writer.LocationID = iRemanentLocationID;
                        if (blnHasValue)
                        {
                            iData = ExpressConvert.ShortsToInt(arrDataRegs[j], arrDataRegs[j + 1]);
                            objDataPoint = new DataPoint(iData, dtTimeStamp, objStatus);
                            writer.WriteDataPoint(objDataPoint);

                            // The previous valued channel's differential is its cumulative count
                            // minus this one's. Example: cumulative counts 1000, 300 and 50 give
                            // differentials 700 and 250 here, and 50 after the loop.
                            if (iData2 > -1)
                            {
                                m_inputDifferentialParticleChannels[iPreviousIndex].CopySettingsTo(writer);
                                writer.LocationID = iRemanentLocationID;
                                objDataPoint = new DataPoint(iData2 - iData, dtTimeStamp, objStatus);
                                writer.WriteDataPoint(objDataPoint);

                                iData2 = iData;
                                iPreviousIndex = iLast;
                            }
                            else
                            {
                                iData2 = iData;
                                iPreviousIndex = iLast;
                            }

                            // Summations run only for continuous collection and positions 1 to 32;
                            // when Add reports true, the count it returned through the ref is
                            // written and reset.
                            if (writer.DataCollectionType.Equals(DortaTra.DataStructures.DataSets.DataCollectionTypes.Continuous) && iPosition > 0 && iPosition <= MaxManifoldPosition && m_SummationObjPerManifoldPos[iPosition] != null && m_SummationObjPerManifoldPos[iPosition].Add(iLast, iData, dblFlowRate, dtTimeStamp, ref iSummationCount))
                            {
                                m_inputSummationParticleChannels[iLast].CopySettingsTo(writer);
                                writer.LocationID = iRemanentLocationID;
                                objDataPoint = new DataPoint(iSummationCount, dtTimeStamp, objStatus);
                                writer.WriteDataPoint(objDataPoint);
                                iSummationCount = 0;
                            }
                        }
                        else
                        {
                            // A missing value writes a sensor-failure status instead of a point,
                            // and the normalized branch below also writes a suspended status.
                            iData = 0;
                            writer.WriteStatus(DataCollectionState.Suspended, Strings.DataCollectionErrorSensorFailure, dtTimeStamp);
                        }

                        m_inputCumulativeNormalizedParticleChannels[iLast].CopySettingsTo(writer);
                        writer.LocationID = iRemanentLocationID;
                        // Normalized count is count per sample volume; converted to particles per
                        // cubic meter and multiplied by the channel's particle mass from setup, it
                        // gives the mass concentration.
                        if (blnHasValue && dblFlowRate > double.Epsilon)
                        {
                            dblTemp = (double)iData / dblFlowRate;
                            objDataPoint = new DataPoint(dblTemp, dtTimeStamp, objStatus);
                            writer.WriteDataPoint(objDataPoint);

                            double dblParts = UnitServices.Convert(dblTemp, writer.Units, DortaTra.DataStructures.DataSets.UnitTypes.ParticlesPerCubicMeter);
                            double dblMass = m_ParticleMass[iLast] * dblParts;

                            m_inputIAQMassConcentrationChannels[iLast].CopySettingsTo(writer);
                            writer.LocationID = iRemanentLocationID;
                            objDataPoint = new DataPoint(dblMass, dtTimeStamp, objStatus);
                            writer.WriteDataPoint(objDataPoint);
                        }
                        else
                        {
                            writer.WriteStatus(DataCollectionState.Suspended, Strings.DataCollectionErrorSensorFailure, dtTimeStamp);
                        }
                    }

                    iLast++;

                    j += 2;
                }

                // The last valued channel's differential is its full cumulative count.
                if (iData2 > -1)
                {
                    m_inputDifferentialParticleChannels[iPreviousIndex].CopySettingsTo(writer);
                    writer.LocationID = iRemanentLocationID;
                    objDataPoint = new DataPoint(iData2, dtTimeStamp, objStatus);
                    writer.WriteDataPoint(objDataPoint);
                }

                // Analog validity bits come from their own register, with the same version rule as
                // above.
                i16Status = 65535;
                if (m_msgBuilder.ModbusMapVersion >= 138)
                {
                    iAddress = ModbusConvert.PlcAddressToZeroBasedAddress(30073);
                    i16Status = (ushort)arrDataRegs[iAddress];
                }

                iLast = 0;
                j = ModbusConvert.PlcAddressToZeroBasedAddress(30041);
                k = ModbusConvert.PlcAddressToZeroBasedAddress(30071);
                while (j <= k)
                {
                    blnHasValue = (i16Status & 1) == 1;
                    i16Status = (ushort)ExpressConvert.ShiftRightInt(i16Status, 1);
                    if (m_inputAnalogChannels[iLast].Enabled)
                    {
                        m_inputAnalogChannels[iLast].CopySettingsTo(writer);
                        // Analog channels are written under the contact's location, not the
                        // position's.
                        writer.LocationID = m_cfgContact.LocationID;

                        if (blnHasValue)
                        {
                            // Analog values are 32-bit floats whose words are swapped relative to
                            // the order ShortsToInt reads them.
                            iData = ExpressConvert.ShortsToInt(arrDataRegs[j], arrDataRegs[j + 1]);
                            iData = ExpressConvert.SwapWords(iData);
                            dblTemp = ExpressConvert.IntToFloat(iData);
                            objDataPoint = new DataPoint(dblTemp, dtTimeStamp, objStatus);
                            writer.WriteDataPoint(objDataPoint);
                        }
                        else
                            writer.WriteStatus(DataCollectionState.Suspended, Strings.DataCollectionErrorSensorFailure, dtTimeStamp);
                    }

                    iLast++;

                    j += 2;
                }
            }
            catch (Exception ex)
            {
                DiagnosticServices.Log(ex);
            }

            return true;
        }

        /// <summary>
        /// Writes a Starting status for each data set this driver will feed, then resets the
        /// statuses of the contact's data sets not touched in this pass and refreshes alarm status.
        /// The position input and analog series use the contact location; sampling and particle
        /// series are written once per distinct position's location.
        /// </summary>
        protected override void InitDataStatuses()
        {
            DataSetWriter objWriter;
            int k, iNextPos;

            DateTime dtTimeStamp = DateTime.Now;

            objWriter = new DataSetWriter();
            objWriter.InstrumentContactID = m_statusContact.ContactID;
            objWriter.InstrumentID = m_statusContact.InstrumentID;
            objWriter.DataCollectionType = DortaTra.DataStructures.DataSets.DataCollectionTypes.Continuous;
            objWriter.LocationID = m_cfgContact.LocationID;
            objWriter.InstrumentChannel = 0;
            m_inputManifoldPosition.CopySettingsTo(objWriter);
            objWriter.WriteStatus(DataCollectionState.Starting, dtTimeStamp);

            // The sorted set drops repeated positions so each gets one set of statuses; e.g. the
            // sequence [3, 1, 3] yields 1 then 3.
            SortedSet<int> positionsForAllManifolds = new SortedSet<int>();
            positionsForAllManifolds.AddRange(m_colManifoldPositionSequence);
            foreach (int currManifoldPosition in positionsForAllManifolds)
            {
                iNextPos = GetPositionLocationID(currManifoldPosition);

                m_inputSampleTime.CopySettingsTo(objWriter);
                objWriter.LocationID = iNextPos;
                objWriter.WriteStatus(DataCollectionState.Starting, dtTimeStamp);

                m_inputSampleVolume.CopySettingsTo(objWriter);
                objWriter.LocationID = iNextPos;
                objWriter.WriteStatus(DataCollectionState.Starting, dtTimeStamp);

                // Only particle channels still enabled after GetDataTypes get statuses, covering
                // all five series of each.
                for (k = 0; k <= m_inputCumulativeParticleChannels.Length - 1; k++)
                {
                    if (m_inputCumulativeParticleChannels[k].Enabled)
                    {
                        m_inputCumulativeParticleChannels[k].CopySettingsTo(objWriter);
                        objWriter.LocationID = iNextPos;
                        objWriter.WriteStatus(DataCollectionState.Starting, dtTimeStamp);

                        m_inputCumulativeNormalizedParticleChannels[k].CopySettingsTo(objWriter);
                        objWriter.LocationID = iNextPos;
                        objWriter.WriteStatus(DataCollectionState.Starting, dtTimeStamp);

                        m_inputDifferentialParticleChannels[k].CopySettingsTo(objWriter);
                        objWriter.LocationID = iNextPos;
                        objWriter.WriteStatus(DataCollectionState.Starting, dtTimeStamp);

                        m_inputIAQMassConcentrationChannels[k].CopySettingsTo(objWriter);
                        objWriter.LocationID = iNextPos;
                        objWriter.WriteStatus(DataCollectionState.Starting, dtTimeStamp);

                        m_inputSummationParticleChannels[k].CopySettingsTo(objWriter);
                        objWriter.LocationID = iNextPos;
                        objWriter.WriteStatus(DataCollectionState.Starting, dtTimeStamp);
                    }

                }
            }

            for (k = 0; k <= m_inputAnalogChannels.Length - 1; k++)
            {
                if (m_inputAnalogChannels[k].Enabled)
                {
                    m_inputAnalogChannels[k].CopySettingsTo(objWriter);
                    objWriter.LocationID = m_cfgContact.LocationID;
                    objWriter.WriteStatus(DataCollectionState.Starting, dtTimeStamp);
                }
            }
            // Must follow all the writes, since it uses the list of data sets written to; the
            // contact's data sets missing from that list are reset.
            DataSetServices.ResetInstrumentContactStatusesNotIn(m_cfgContact.ContactID, objWriter.DataSetsLastWrittenTo);
            UpdateInstrumentAlarmStatus();
        }

        /// <summary>
        /// Modbus exception replies are turned into a timeout for the command that caused them, so
        /// that command's timeout handler runs; every other message goes to the base.
        /// </summary>
        public override bool HandleMessage(DriverMsg msg)
        {
            if (msg == null)
                return false;

            switch (msg)
            {
                case DriverMsgResponseModbusException objMessage:
                    OnTimeout(new DriverMsgTimeout(msg.DriverID, msg.Tag, objMessage.CommandSent));
                    return true;
                default:
                    break;
            }

            return base.HandleMessage(msg);
        }

        /// <summary>
        /// Fills clock writes just before sending, so the device gets the time of transmission
        /// rather than of queueing. SetClockHigh stores the encoded time in its tag and sends
        /// element 1 of the word split; SetClockLow sends element 0 of the value in its own tag.
        /// Errors are logged and the message is still passed to the base.
        /// </summary>
        protected override bool SendMessage(DriverMsg msg)
        {
            if (msg == null)
                return false;

            // Messages without a tag are rejected before reaching the base.
            if (msg.Tag == null)
                return false;

            try
            {
                DriverMsgTagRt objTag = (DriverMsgTagRt)msg.Tag;

                switch ((LorledorStarModbusMsgCommandID)objTag.CommandID)
                {
                    case LorledorStarModbusMsgCommandID.SetClockHigh:
                        {
                            DriverMsgCommandModbusWriteReg objMessage = (DriverMsgCommandModbusWriteReg)msg;
                            objTag.Tag = ExpressConvert.DateTimeToInt(DateTime.Now);
                            objMessage.WriteValue = ExpressConvert.IntToShorts((int)objTag.Tag)[1];

                            break;
                        }
                    case LorledorStarModbusMsgCommandID.SetClockLow:
                        {
                            DriverMsgCommandModbusWriteReg objMessage = (DriverMsgCommandModbusWriteReg)msg;
                            objMessage.WriteValue = ExpressConvert.IntToShorts((int)objTag.Tag)[0];

                            break;
                        }
                }
            }
            catch (Exception ex)
            {
                DiagnosticServices.Log(ex);
            }

            return base.SendMessage(msg);
        }

        /// <summary>
        /// Maps a position to a location ID through the driver parameter position_NN_location; with
        /// no driver config or an empty parameter the position number itself is returned. A
        /// non-numeric parameter makes int.TryParse set the result to 0.
        /// </summary>
        protected override int GetPositionLocationID(int iPosition)
        {
            string sParamKey;
            int retval = iPosition;
            if (m_cfgDriver == null)
                return retval;

            sParamKey = string.Format(ParamPositionLocationFormatKey, iPosition);
            sParamKey = m_cfgDriver.Parameters.get_Param(sParamKey);
            if (sParamKey.Length > 0)
                int.TryParse(sParamKey, out retval);

            return retval;
        }
    }
}
