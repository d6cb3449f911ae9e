/*
 * Runs a manifold sampling controller over Modbus as a chain of queued commands, where each
 * response schedules the next step. Start queues a device-info read. OnResponseDeviceInfo checks
 * the product and model strings, records the instrument and calls SendInitCommands, which writes
 * the timing settings and position sequence, reads the channel types and starts the instrument.
 * OnResponseRunning then alternates serial-number and device-status reads, calls Start again on a
 * changed serial or a not-running status, and fetches a record when the new-data bit is set.
 * SaveData files each record under the location mapped from its manifold position, using the
 * position sequence and per-position Summation objects built during setup.
 */
using System;
using System.Collections.Generic;
using Instrumentation.Protocols.Lorledor;
using Instrumentation.Protocols.Modbus;
using DortaTra.Core;
using DortaTra.Database;
using DortaTra.Database.DataSets;
using DortaTra.Database.Instrumentation.Devices;
using DortaTra.Database.Locations;
using DortaTra.Database.Properties;
using DortaTra.DataStructures.DataSets;
using DortaTra.DataStructures.Instrumentation.Devices;
using DortaTra.DataStructures.Instrumentation.Drivers;
using DortaTra.Instrumentation.Drivers;

namespace Instrumentation.Drivers.Lorledor
{
    public class DriverRtLorledorMiniManifoldController : DriverRtModbus
    {
        #region constants

        /// <summary>
        /// Driver-parameter key, default and bounds for the purge time; SendInitCommands reads this
        /// key and sends the value as the SetInitialDelayHigh and SetInitialDelayLow register pair.
        /// </summary>
        public const string ParamPurgeTimeKey = "purge_time";
        public const int ParamPurgeTimeDefault = 15;
        public const int ParamPurgeTimeMin = 5;
        public const int ParamPurgeTimeMax = 86399;

        /// <summary>
        /// Key, default and bounds for the hold time; SendInitCommands stores the parsed value in
        /// m_HoldTime as well as writing it to the device as a high and low word.
        /// </summary>
        public const string ParamHoldTimeKey = "hold_time";
        public const int ParamHoldTimeDefault = 0;
        public const int ParamHoldTimeMin = 0;
        public const int ParamHoldTimeMax = 86399;

        /// <summary>
        /// Key, default and bounds for the sample time; SendInitCommands stores the parsed value in
        /// m_SampleTime and writes it as the SetSampleTimeHigh and SetSampleTimeLow pair.
        /// </summary>
        public const string ParamSampleTimeKey = "sample_time";
        public const int ParamSampleTimeDefault = 600;
        public const int ParamSampleTimeMin = 30;
        public const int ParamSampleTimeMax = 86399;

        /// <summary>
        /// Format for the per-position location parameter; position 3 gives the key
        /// position_03_location, which GetPositionLocationID reads.
        /// </summary>
        public const string ParamPositionLocationFormatKey = "position_{0:00}_location";

        /// <summary>
        /// Format for the sequence entries, numbered from 1, so the first key is
        /// sequence_01_position; ParamSequenceMax caps how many entries SendInitCommands reads and
        /// writes to consecutive registers from 46001.
        /// </summary>
        public const string ParamSequencePositionFormatKey = "sequence_{0:00}_position";
        public const int ParamSequenceMax = 32;

        /// <summary>
        /// Highest position that gets a Summation object; SaveData still writes records from other
        /// positions but skips summation for them.
        /// </summary>
        public const int MaxManifoldPosition = 6;

        #endregion

        #region fields

        /// <summary>
        /// Settings for the manifold-position series; its LocationID is set to the contact's
        /// location when the GetDataEnables response arrives.
        /// </summary>
        private InstrumentDataInputSettings            m_inputManifoldPosition;
        /// <summary>
        /// Positions in the order written to the device, refilled by SendInitCommands and cleared
        /// by Start; InitDataStatuses reads it to decide which locations get Starting statuses.
        /// </summary>
        private List<int>                                   m_colManifoldPositionSequence;
        /// <summary>
        /// One Summation per manifold position, indexed by the position itself, so slot 0 stays
        /// empty; the slots get new objects each time a GetDataTypes response is handled.
        /// </summary>
        protected Summation[]                               m_SummationObjPerManifoldPos = new Summation[MaxManifoldPosition + 1];
        #endregion

        #region methods
        /// <summary>
        /// Binds the base-class callback slots to this class's handlers so QueueMessage calls can
        /// name their response and timeout handlers; the manifold-position input starts enabled
        /// with its data type fixed.
        /// </summary>
        public DriverRtLorledorMiniManifoldController()
        {
            m_inputManifoldPosition = new InstrumentDataInputSettings();
            m_inputManifoldPosition.Enabled = true;
            m_inputManifoldPosition.DataType = DataTypes.ManifoldPosition;

            m_delResponseInit           = OnResponseInit;
            m_delResponseRunning        = OnResponseRunning;
            m_delResponseStopping       = OnResponseStopping;
            m_delResponseDeviceInfo     = OnResponseDeviceInfo;
            m_delResponseData           = OnResponseData;
            m_delTimeoutRestart         = OnTimeoutRestart;
            m_delTimeoutStop            = OnTimeoutStop;
            m_delResponseDataBuffer = OnResponseDataBuffer;
            m_delResponseBufferDownload = OnResponseBufferDownload;
            m_colManifoldPositionSequence = new List<int>();
        }

        /// <summary>
        /// Returns false without a contact config or message builder, or when the base start fails.
        /// Otherwise it only queues the device-info read and returns true, so the rest of setup
        /// happens later in OnResponseDeviceInfo and SendInitCommands. A timeout on that read goes
        /// to OnTimeoutRestart. OnResponseRunning calls this method again to re-initialise after a
        /// serial-number change, a not-running status or an unexpected command ID.
        /// </summary>
        public override bool Start()
        {
            if (m_cfgContact == null || m_msgBuilder == null) { return false; }

            if (!base.Start()) { return false; }

            // Cleared here as well as in SendInitCommands, so if a restart fails before reaching
            // SendInitCommands, InitDataStatuses sees no positions from the previous run.
            m_colManifoldPositionSequence.Clear();

            LorledorStarModbusMsgCommandID commandID;
            DriverMsgCommand msgCmd;
            commandID = LorledorStarModbusMsgCommandID.GetDeviceInfo;
            msgCmd = m_msgBuilder.BuildMessage(commandID);
            QueueMessage(msgCmd, (int)commandID, 0, 2, 500, m_delResponseDeviceInfo, m_delTimeoutRestart);

            return true;
        }

        /// <summary>
        /// Queues the setup in this order: remote mode, stop, channel enables, types and units,
        /// clock, purge, hold and sample times, the position sequence and its terminator, the data
        /// index, an optional buffer download and finally start. OnResponseInit decodes the enables
        /// and types reads. The InstrumentStart response goes to OnResponseRunning, which sets the
        /// driver to Running. Timeouts anywhere in the chain go to OnTimeoutRestart.
        /// OnResponseDeviceInfo calls this method once the device has passed its identity check.
        /// </summary>
        private void SendInitCommands()
        {
            if (m_cfgDriver == null || m_cfgContact == null || m_msgBuilder == null) { return; }

            LorledorStarModbusMsgCommandID commandID;
            DriverMsgCommand msgCmd;
            commandID = LorledorStarModbusMsgCommandID.SetModeRemote;
            msgCmd = m_msgBuilder.BuildMessage(commandID);
            QueueMessage(msgCmd, (int)commandID, 0, 2, 1000, m_delResponseInit, m_delTimeoutRestart);

            commandID = LorledorStarModbusMsgCommandID.InstrumentStop;
            msgCmd = m_msgBuilder.BuildMessage(commandID);
            QueueMessage(msgCmd, (int)commandID, 500, 2, 1000, null, m_delTimeoutRestart);

            commandID = LorledorStarModbusMsgCommandID.GetDataEnables;
            msgCmd = m_msgBuilder.BuildMessage(commandID);
            QueueMessage(msgCmd, (int)commandID, 500, 2, 500, m_delResponseInit, m_delTimeoutRestart);

            commandID = LorledorStarModbusMsgCommandID.GetDataTypes;                        
            msgCmd = m_msgBuilder.BuildMessage(commandID);
            QueueMessage(msgCmd, (int)commandID, 0, 2, 500, m_delResponseInit, m_delTimeoutRestart);            

            commandID = LorledorStarModbusMsgCommandID.GetDataUnits;                        
            msgCmd = m_msgBuilder.BuildMessage(commandID);
            QueueMessage(msgCmd, (int)commandID, 0, 2, 500, m_delResponseInit, m_delTimeoutRestart);  
           
                  
            // SendMessage sets the values written by SetClockHigh and SetClockLow from
            // DateTime.Now at the moment each message is sent, so the clock follows send time
            // rather than queue time; SaveClock follows them.
            commandID = LorledorStarModbusMsgCommandID.SetClockHigh;            
            msgCmd = m_msgBuilder.BuildMessage(commandID, (short)0);
            QueueMessage(msgCmd, (int)commandID, 0, 2, 500, m_delResponseInit, m_delTimeoutRestart);

            commandID = LorledorStarModbusMsgCommandID.SetClockLow;
            msgCmd = m_msgBuilder.BuildMessage(commandID, (short)0);
            QueueMessage(msgCmd, (int)commandID, 0, 2, 500, null, m_delTimeoutRestart);

            commandID = LorledorStarModbusMsgCommandID.SaveClock;
            msgCmd = m_msgBuilder.BuildMessage(commandID);
            QueueMessage(msgCmd, (int)commandID, 0, 2, 500, m_delResponseInit, m_delTimeoutRestart);

            string sValue;

            // Each 32-bit setting is split by IntToShorts and written as two registers: element 1
            // goes with the High command and element 0 with the Low command. A purge time that
            // fails to parse is caught, and both words are sent as 0.
            sValue = m_cfgDriver.Parameters.get_Param(ParamPurgeTimeKey);
            commandID = LorledorStarModbusMsgCommandID.SetInitialDelayHigh;
            short shortWord = 0;
            try { shortWord = DortaTra.Core.ExpressConvert.IntToShorts(int.Parse(sValue))[1]; }
            catch { }
            msgCmd = m_msgBuilder.BuildMessage(commandID, shortWord);
            QueueMessage(msgCmd, (int)commandID, 0, 2, 500, null, m_delTimeoutRestart);
            commandID = LorledorStarModbusMsgCommandID.SetInitialDelayLow;
            try { shortWord = DortaTra.Core.ExpressConvert.IntToShorts(int.Parse(sValue))[0]; }
            catch { }
            msgCmd = m_msgBuilder.BuildMessage(commandID, shortWord);
            QueueMessage(msgCmd, (int)commandID, 0, 2, 500, null, m_delTimeoutRestart);

            sValue = m_cfgDriver.Parameters.get_Param(ParamHoldTimeKey);
            // The hold time is also parsed here outside any try, so an empty or non-numeric
            // hold_time throws at this line. The exception leaves SendInitCommands and is logged
            // by the catch in OnResponseDeviceInfo, and the remaining setup commands, including
            // InstrumentStart, are not queued.
            m_HoldTime = int.Parse(sValue);
            commandID = LorledorStarModbusMsgCommandID.SetHoldTimeHigh;
            shortWord = 0;
            try { shortWord = DortaTra.Core.ExpressConvert.IntToShorts(int.Parse(sValue))[1]; }
            catch { }
            msgCmd = m_msgBuilder.BuildMessage(commandID, shortWord);
            QueueMessage(msgCmd, (int)commandID, 0, 2, 500, null, m_delTimeoutRestart);
            commandID = LorledorStarModbusMsgCommandID.SetHoldTimeLow;
            try { shortWord = DortaTra.Core.ExpressConvert.IntToShorts(int.Parse(sValue))[0]; }
            catch { }
            msgCmd = m_msgBuilder.BuildMessage(commandID, shortWord);
            QueueMessage(msgCmd, (int)commandID, 0, 2, 500, null, m_delTimeoutRestart);

            sValue = m_cfgDriver.Parameters.get_Param(ParamSampleTimeKey);
            // As with the hold time, m_SampleTime is parsed without a guard, so a bad sample_time
            // ends the setup at this point.
            m_SampleTime = int.Parse(sValue);
            shortWord = 0;
            try { shortWord = DortaTra.Core.ExpressConvert.IntToShorts(int.Parse(sValue))[1]; }
            catch { }
            commandID = LorledorStarModbusMsgCommandID.SetSampleTimeHigh;
            msgCmd = m_msgBuilder.BuildMessage(commandID, shortWord);
            QueueMessage(msgCmd, (int)commandID, 0, 2, 500, null, m_delTimeoutRestart);
            try { shortWord = DortaTra.Core.ExpressConvert.IntToShorts(int.Parse(sValue))[0]; }
            catch { }
            commandID = LorledorStarModbusMsgCommandID.SetSampleTimeLow;
            msgCmd = m_msgBuilder.BuildMessage(commandID, shortWord);
            QueueMessage(msgCmd, (int)commandID, 0, 2, 500, null, m_delTimeoutRestart);

            // Reads sequence_01_position onward and writes each position to its own register:
            // 46001 for the first entry, 46002 for the second, and so on. The loop stops at the
            // first empty, unparsable or zero entry, or after ParamSequenceMax entries. For
            // example, entries 3, 1 and 5 followed by an empty sequence_04 write 3, 1 and 5 to
            // 46001 through 46003, and the terminator below goes to 46004.
            m_colManifoldPositionSequence.Clear();
            int index;                            
            for (index = 0; index <= ParamSequenceMax - 1; index++)
            {
                sValue = ParamSequencePositionFormatKey;                
                sValue = string.Format(sValue, index + 1);
                sValue = m_cfgDriver.Parameters.get_Param(sValue);
                if (sValue.Length <= 0) { break; }
                shortWord = 0;
                // TryParse leaves shortWord at 0 on failure, so a non-numeric entry ends the
                // sequence the same way an explicit 0 does.
                short.TryParse(sValue, out shortWord);
                if(shortWord == 0) { break; }
                m_colManifoldPositionSequence.Add(shortWord);                
                DriverMsgCommandModbusWriteReg MsgMAPos = new DriverMsgCommandModbusWriteReg(
                    this.DriverID,
                    null,
                    (short)m_msgBuilder.DeviceAddress,
                    46001 + index,
                    shortWord);
                // commandID still holds SetSampleTimeLow from above, so these register writes
                // carry that ID in their tag. With no response handler, the ID only matters to
                // SendMessage, whose switch does nothing for it.
                QueueMessage(MsgMAPos, (int)commandID, 0, 2, 500, null, m_delTimeoutRestart);
            }            
            // With no usable entry, the sequence becomes position 1 alone: 1 goes to 46001, index
            // becomes 1 and the terminator goes to 46002, and m_colManifoldPositionSequence holds
            // just 1.
            if(index <= 0)
            {
                shortWord = 1;
                m_colManifoldPositionSequence.Add(1);                
                DriverMsgCommandModbusWriteReg MsgMAPos = new DriverMsgCommandModbusWriteReg(
                    this.DriverID,
                    null,
                    (short)m_msgBuilder.DeviceAddress,
                    46001 + index,
                    shortWord);
                QueueMessage(MsgMAPos, (int)commandID, 0, 2, 500, null, m_delTimeoutRestart);
                index = 1;
            }            
            // A zero written after the last entry marks where the sequence ends; after a full
            // 32-entry loop it lands at 46033.
            shortWord = 0;
            DriverMsgCommandModbusWriteReg MsgMAPosTerm = new DriverMsgCommandModbusWriteReg(
                this.DriverID,
                null,
                (short)m_msgBuilder.DeviceAddress,
                46001 + index,
                shortWord);
            QueueMessage(MsgMAPosTerm, (int)commandID, 0, 2, 500, null, m_delTimeoutRestart);

            // The record index is reset to -1 and sent with SetDataIndex before any data or buffer
            // read is queued.
            m_RecordIndex = -1;
            commandID = LorledorStarModbusMsgCommandID.SetDataIndex;
            msgCmd = m_msgBuilder.BuildMessage(commandID, m_RecordIndex);
            QueueMessage(msgCmd, (int)commandID, 0, 2, 500, null, m_delTimeoutRestart);
            // The buffer is downloaded only when OnResponseDeviceInfo found records and the
            // contact allows downloads; the GetData response goes to OnResponseBufferDownload.
            if (m_NumberOfBufferRecords > 0 && m_cfgContact.DataBufferDownloadEnabled)
            {
                commandID = LorledorStarModbusMsgCommandID.GetData;
                msgCmd = m_msgBuilder.BuildMessage(commandID);
                QueueMessage(msgCmd, (int)commandID, 0, 2, 1000, m_delResponseBufferDownload, m_delTimeoutRestart);
            }


            // Queued after every setting and the position sequence; its response goes to
            // OnResponseRunning, which sets the driver to Running.
            commandID = LorledorStarModbusMsgCommandID.InstrumentStart;
            msgCmd = m_msgBuilder.BuildMessage(commandID);
            QueueMessage(msgCmd, (int)commandID, 0, 2, 1000, m_delResponseRunning, m_delTimeoutRestart);
        }

        /// <summary>
        /// Calls base.Stop first. Without a message builder it marks the driver Stopped at once.
        /// Otherwise it queues InstrumentStop and then SetModeLocal, the counterpart of the
        /// SetModeRemote sent during setup. Both responses go to OnResponseStopping and both
        /// timeouts to OnTimeoutStop, so those handlers decide the final state.
        /// </summary>
        public override void Stop()
        {
            base.Stop();

            if (m_msgBuilder == null)
            {
                this.UpdateDriverState(DriverState.Stopped);

                return;
            }

            LorledorStarModbusMsgCommandID commandID;
            DriverMsgCommand msgCmd;
            commandID = LorledorStarModbusMsgCommandID.InstrumentStop;
            msgCmd = m_msgBuilder.BuildMessage(commandID);
            QueueMessage(msgCmd, (int)commandID, 0, 2, 500, m_delResponseStopping, m_delTimeoutStop);

            commandID = LorledorStarModbusMsgCommandID.SetModeLocal;
            msgCmd = m_msgBuilder.BuildMessage(commandID);
            QueueMessage(msgCmd, (int)commandID, 500, 2, 500, m_delResponseStopping, m_delTimeoutStop);
        }

        /// <summary>
        /// Handles setup responses once ResponseInitBase lets them through. Only GetDataEnables and
        /// GetDataTypes do work here; other IDs routed to this handler, such as SetModeRemote or
        /// SaveClock, fall through the switch. regValues is null for anything that is not a
        /// register read. Any exception is logged, and nothing here triggers a restart.
        /// </summary>
        private void OnResponseInit(object sender, EventArgsDriverMsgResponse e)
        {
            if (!ResponseInitBase(sender, e)) { return; }

            try
            {
                DriverMsgTagRt driverMsgTag = (DriverMsgTagRt)e.Message.CommandSent.Tag;
                InstrumentDataInputSettings inet;
                short[] regValues;
                if (e.Message is DriverMsgResponseModbusReadRegs) { regValues = ((DriverMsgResponseModbusReadRegs)e.Message).ReadRegisters; }
                else { regValues = null; }                
                LorledorStarModbusMsgCommandID commandID = (LorledorStarModbusMsgCommandID)driverMsgTag.CommandID;

                switch (commandID)
                {
                    case LorledorStarModbusMsgCommandID.GetDataEnables:
                        // The enables response only sets the manifold-position input's location;
                        // the register values are not read in this case.
                        m_inputManifoldPosition.LocationID = m_cfgContact.LocationID;                        
                        break;
                    // Decodes two blocks of type strings, each channel taking two registers: 16
                    // particle channels at 30009 to 30039 and 16 analog channels at 30041 to
                    // 30071. It then builds new per-position Summation objects sized to the number
                    // of active particle channels.
                    case LorledorStarModbusMsgCommandID.GetDataTypes:
                        {
                            int prevChannel;
                            double prevSize;
                            int countActiveParticleChannels;
                            string sParticleDensity;
                            double dParticleDensity;
                            // The density property (default 2.5) is turned into a string and
                            // parsed back below; if that parse fails, CalcParticleMass is called
                            // without a density.
                            sParticleDensity = PropertyManager.Get("particle_density", 2.5).ToString();
                            dParticleDensity = 0;

                            int iChannel;                            
                            iChannel = ModbusConvert.PlcAddressToZeroBasedAddress(30009);
                            int thruAddress;
                            thruAddress = ModbusConvert.PlcAddressToZeroBasedAddress(30039);
                            prevChannel = -1;
                            prevSize = 0;
                            countActiveParticleChannels = 0;
                            int index = 0;
                            // Only channels that are already enabled are examined. index still
                            // advances for disabled channels, so all the per-channel arrays stay
                            // aligned with the register pairs.
                            for(; iChannel <= thruAddress; iChannel = iChannel + 2)
                            {                                
                                if(m_inputCumulativeParticleChannels[index].Enabled == true)
                                {
                                    string sDataType = ExpressConvert.ShortsToStr(regValues, iChannel, iChannel + 1);
                                    // A particle-count type string gives the channel its size,
                                    // which sets the types of its cumulative, normalized,
                                    // differential, summation and mass series; any other string
                                    // disables all five.
                                    if (DataType.IsParticleCount(sDataType))
                                    {
                                        countActiveParticleChannels++;
                                        double pSize = ExpressConvert.StringToFloat(sDataType, true);
                                        inet = m_inputCumulativeParticleChannels[index];
                                        inet.DataType = DataType.CreateAirborneParticleCountType(pSize);
                                        inet = m_inputCumulativeNormalizedParticleChannels[index];
                                        inet.DataType = DataType.CreateAirborneNormalizedParticleCountType(pSize);
                                        inet = m_inputDifferentialParticleChannels[index];
                                        inet.DataType = DataType.CreateDifferentialParticleCountType(pSize);
                                        inet = m_inputSummationParticleChannels[index];
                                        inet.DataType = DataType.CreateSummationParticleCountType(pSize);
                                        inet = m_inputIAQMassConcentrationChannels[index];
                                        inet.DataType = DataType.CreateIAQMassConcentrationType(pSize);

                                        // Each active channel's mass is computed once the next
                                        // active channel's size is known, using the two sizes as
                                        // the bin limits. For sizes 0.3, 0.5 and 1.0 on channels
                                        // 0, 1 and 2, mass[0] uses 0.3 and 0.5, mass[1] uses 0.5
                                        // and 1.0, and mass[2] is set after the loop from 1.0 and
                                        // 0.
                                        if (prevChannel > -1)
                                        {
                                            m_ParticleMass[prevChannel] = double.TryParse(sParticleDensity, out dParticleDensity) ? Math.CalcParticleMass(prevSize, pSize, dParticleDensity) : Math.CalcParticleMass(prevSize, pSize);
                                            prevChannel = index;
                                            prevSize = pSize;
                                        }
                                        else
                                        {
                                            prevChannel = index;
                                            prevSize = pSize;
                                        }
                                    }
                                    else
                                    {
                                        inet = m_inputCumulativeParticleChannels[index];
                                        inet.Enabled = false;
                                        inet.DataType = DataTypes.None;
                                        inet = m_inputCumulativeNormalizedParticleChannels[index];
                                        inet.Enabled = false;
                                        inet.DataType = DataTypes.None;
                                        inet = m_inputDifferentialParticleChannels[index];
                                        inet.Enabled = false;
                                        inet.DataType = DataTypes.None;
                                        inet = m_inputIAQMassConcentrationChannels[index];
                                        inet.Enabled = false;
                                        inet.DataType = DataTypes.None;
                                        inet = m_inputSummationParticleChannels[index];
                                        inet.Enabled = false;
                                        inet.DataType = DataTypes.None;
                                    }
                                }

                                index++;
                            }
                            // The last active channel has no upper neighbour, so its mass uses 0
                            // as the upper size.
                            if (prevChannel > -1)
                            {
                                m_ParticleMass[prevChannel] = double.TryParse(sParticleDensity, out dParticleDensity) ? Math.CalcParticleMass(prevSize, 0, dParticleDensity) : Math.CalcParticleMass(prevSize, 0);
                            }

                            index = 0;
                            iChannel = ModbusConvert.PlcAddressToZeroBasedAddress(30041);
                            thruAddress = ModbusConvert.PlcAddressToZeroBasedAddress(30071);
                            // Analog channels are typed whatever their current Enabled flag, and
                            // their channel numbers run from 1. A type that is None or not
                            // selectable disables the channel; this pass only ever disables and
                            // never turns a channel on.
                            for(; iChannel <= thruAddress; index++, iChannel += 2)
                            {
                                string sDataType = ExpressConvert.ShortsToStr(regValues, iChannel, iChannel + 1);
                                inet = m_inputAnalogChannels[index];
                                inet.DataType = new DataType(sDataType);
                                inet.InstrumentChannel = (short)(index + 1);
                                if (inet.DataType.Equals(DataTypes.None) || !inet.DataType.IsSelectable())
                                {
                                    inet.Enabled = false;
                                }
                                else if (inet.DataType.Equals(DataTypes.CalibrationReference))
                                {
                                    // A calibration-reference channel stays enabled but gets
                                    // instrument channel 0 instead of its position number.
                                    inet.InstrumentChannel = 0;
                                }
                            }

                            // Summation settings come from global properties, defaulting to
                            // rolling, a volume of 1.0 and cubic feet. New objects replace any
                            // from an earlier setup, so running sums start over whenever this
                            // response is handled.
                            Summation.SummationType m_SumType;
                            m_SumType = (PropertyManager.Get("summation_method_rolling", true)) ? Summation.SummationType.Rolling : Summation.SummationType.Block;
                            double m_SumVol;
                            m_SumVol = PropertyManager.Get("summation_volume", 1.0);
                            int iUomID;
                            iUomID = (int)UnitTypeID.FeetCubed;
                            iUomID = PropertyManager.Get("summation_volume_unit", iUomID);
                            Units m_SumUOM;
                            m_SumUOM = new Units(UnitServices.TypeIDToTypeString((UnitTypeID) iUomID));
                            for (int i = 1; i <= MaxManifoldPosition; i++)
                                m_SummationObjPerManifoldPos[i] = new Summation(m_SumType, countActiveParticleChannels, m_SumVol, m_SumUOM);
                        }
                        break;
                }
            }
            catch (Exception ex)
            {
                Logging.DiagnosticServices.Log(ex);
            }
        }

        /// <summary>
        /// Runs the polling loop. InstrumentStart, unless a buffer download is starting, queues
        /// location and serial-number reads. GetSerialNumber leads to GetDeviceStatus, and
        /// GetDeviceStatus queues the next GetSerialNumber, so the two reads alternate while the
        /// same device keeps running. Any command ID not listed calls Start, and exceptions are
        /// only logged.
        /// </summary>
        private void OnResponseRunning(object sender, EventArgsDriverMsgResponse e)
        {
            if (m_cfgContact == null || e == null) { return; }
            if (e.Message == null) { return; }
            if (e.Message.CommandSent == null) { return; }
            if (e.Message.CommandSent.Tag == null) { return; }

            try
            {
                DriverMsgTagRt driverMsgTag = (DriverMsgTagRt)e.Message.CommandSent.Tag;
                LorledorStarModbusMsgCommandID commandID;
                short[] regValues;
                if (e.Message is DriverMsgResponseModbusReadRegs) { regValues = ((DriverMsgResponseModbusReadRegs)e.Message).ReadRegisters; }
                else { regValues = null; }
                DriverMsgCommand msgCmd;

                switch ((LorledorStarModbusMsgCommandID)driverMsgTag.CommandID)
                {
                    case LorledorStarModbusMsgCommandID.InstrumentStart:
                        this.UpdateDriverState(DriverState.Running);
                        this.Log(true, false, DortaTra.Core.Strings.LogDriverRTInstrumentStarted);

                        m_LastRealTimeDataCheck = DateTime.Now;

                        // When buffered records are due, this branch queues no reads of its own;
                        // it resets the first-record time, clears the buffer list and calls
                        // CacheOldestRecord instead.
                        if (m_cfgContact.DataBufferDownloadEnabled  && m_NumberOfBufferRecords > 0)
                        {
                            m_BufferFirstRecordTime = DateTime.Now;
                            m_BufferArrayList.Clear();
                            CacheOldestRecord();
                        }
                        else
                        {
                            commandID = LorledorStarModbusMsgCommandID.GetLocationNumber;
                            msgCmd = m_msgBuilder.BuildMessage(commandID);
                            QueueMessage(msgCmd, (int)commandID, 1000, 2, 500, m_delResponseRunning, m_delTimeoutRestart);


                            commandID = LorledorStarModbusMsgCommandID.GetSerialNumber;
                            msgCmd = m_msgBuilder.BuildMessage(commandID);
                            QueueMessage(msgCmd, (int)commandID, 15000, 2, 500, m_delResponseRunning, m_delTimeoutRestart);

                        }
                        break;
                    case LorledorStarModbusMsgCommandID.GetLocationNumber:
                        if (m_statusContact != null)
                        {
                            // Shows the current position in the status text with two digits, so a
                            // register value of 3 appears as 03.
                            string sDriverMessage = DortaTra.Core.Strings.DriverStatusSamplingFromManifoldPositionX;
                            sDriverMessage = string.Format(sDriverMessage, regValues[0].ToString("00"));
                            m_statusContact.DriverMessage = sDriverMessage;

                            this.UpdateDriverStatus();
                        }
                        break;
                    case LorledorStarModbusMsgCommandID.GetSerialNumber:
                        // The serial number is two registers combined the same way as the ID read
                        // in OnResponseDeviceInfo. A different value is logged as a new
                        // instrument, and Start re-runs the whole identification and setup.
                        if (m_statusContact.InstrumentID == DortaTra.Core.ExpressConvert.ShortsToInt(regValues[0], regValues[1]))
                        {
                            commandID = LorledorStarModbusMsgCommandID.GetDeviceStatus;
                            msgCmd = m_msgBuilder.BuildMessage(commandID);
                            QueueMessage(msgCmd, (int)commandID, 0, 2, 500, m_delResponseRunning, m_delTimeoutRestart);
                        }
                        else
                        {
                            Log(true, true, Strings.LogDriverRTNewInstrumentDetected);
                            Start();
                        }

                        break;

                    case LorledorStarModbusMsgCommandID.GetDeviceStatus:
                        // A clear bit 0x001 is handled as not running: the status records a
                        // data-collection error and Start re-initialises the driver. Otherwise,
                        // bit 0x004 triggers a GetData whose response goes to OnResponseData, and
                        // the next serial-number read is queued either way so polling continues.
                        if ((regValues[0] & 0x001) == 0)
                        {
                            m_statusContact.DataCollectionErrorOccurred = true;
                            m_statusContact.MeasurementErrorOccurred = false;
                            m_statusContact.ErrorMessages.Clear();
                            m_statusContact.ErrorMessages.Add(Strings.LogDriverRTInstrumentNotRunning);
                            this.UpdateDriverStatus();
                            this.Log(true, true, Strings.LogDriverRTInstrumentNotRunning);
                            Start();
                        }
                        else
                        {
                            if ((regValues[0] & 0x004) != 0)
                            {
                                Logging.DiagnosticServices.LogDebug(string.Format("Location {0} - New Data Flag set, retrieving latest record.", InstrumentContactConfig.LocationID));
                                // New data is available.
                                commandID = LorledorStarModbusMsgCommandID.GetData;
                                msgCmd = m_msgBuilder.BuildMessage(commandID);
                                QueueMessage(msgCmd, (int)commandID, 0, 2, 1000, m_delResponseData, m_delTimeoutRestart);

                                // The location is re-read after each record request, so the status
                                // text is refreshed alongside the data.
                                commandID = LorledorStarModbusMsgCommandID.GetLocationNumber;
                                msgCmd = m_msgBuilder.BuildMessage(commandID);
                                QueueMessage(msgCmd, (int)commandID, 1000, 2, 500, m_delResponseRunning, m_delTimeoutRestart);

                                // Check for clock setting
                                if (m_bUpdateClock)
                                {
                                    // m_bUpdateClock is only read here. The update stops the
                                    // instrument, writes and saves the time, then starts it again.
                                    // That final InstrumentStart has no response handler, so
                                    // OnResponseRunning does not set Running a second time.
                                    Logging.DiagnosticServices.LogInfo(string.Format("Location {0} - Attempting to update instrument clock.", InstrumentContactConfig.LocationID));
                                    // Stop instrument
                                    commandID = LorledorStarModbusMsgCommandID.InstrumentStop;
                                    msgCmd = m_msgBuilder.BuildMessage(commandID);
                                    QueueMessage(msgCmd, (int)commandID, 0, 2, 500, m_delResponseStopping, m_delTimeoutRestart);

                                    //Set the instrument clock
                                    commandID = LorledorStarModbusMsgCommandID.SetClockHigh;
                                    msgCmd = m_msgBuilder.BuildMessage(commandID, (short)0);
                                    QueueMessage(msgCmd, (int)commandID, 0, 2, 500, m_delResponseInit, m_delTimeoutRestart);

                                    commandID = LorledorStarModbusMsgCommandID.SetClockLow;
                                    msgCmd = m_msgBuilder.BuildMessage(commandID, (short)0);
                                    QueueMessage(msgCmd, (int)commandID, 0, 2, 500, null, m_delTimeoutRestart);

                                    commandID = LorledorStarModbusMsgCommandID.SaveClock;
                                    msgCmd = m_msgBuilder.BuildMessage(commandID);
                                    QueueMessage(msgCmd, (int)commandID, 0, 2, 500, m_delResponseInit, m_delTimeoutRestart);

                                    // Start Instrument
                                    commandID = LorledorStarModbusMsgCommandID.InstrumentStart;
                                    msgCmd = m_msgBuilder.BuildMessage(commandID);
                                    QueueMessage(msgCmd, (int)commandID, 0, 2, 1000, null, m_delTimeoutRestart);
                                }
                            }

                            // Queued after any data and clock commands above, so the next status
                            // cycle is scheduled behind them.
                            commandID = LorledorStarModbusMsgCommandID.GetSerialNumber;
                            msgCmd = m_msgBuilder.BuildMessage(commandID);                            
                            QueueMessage(msgCmd, (int)commandID, 15000, 2, 500, m_delResponseRunning, m_delTimeoutRestart);
                        }
                        break;

                    // An unexpected command ID restarts the driver.
                    default:
                        Start();
                        break;
                }

            }
            catch (Exception ex)
            {
                Logging.DiagnosticServices.Log(ex);
            }
        }

        /// <summary>
        /// Decodes the device-info registers, rejects devices whose product or model does not
        /// match, records the instrument and then calls SendInitCommands. A response that is not a
        /// register read fails the cast and is only logged, with no restart.
        /// </summary>
        private void OnResponseDeviceInfo(object sender, EventArgsDriverMsgResponse e)
        {
            if (m_cfgContact == null || e == null) { return; }
            if (e.Message == null) { return; }

            try
            {
                DriverMsgResponseModbusReadRegs dmResponse = (DriverMsgResponseModbusReadRegs)e.Message;
                if (dmResponse.ReadRegisters == null) { return; }
                if (dmResponse.ReadRegisters.Length == 0) { return; }

                int iModbusAddress;
                float fValue;
                string sValue;
                Units uomValue;

                iModbusAddress = ModbusConvert.PlcAddressToZeroBasedAddress(40005);
                int iModbusAddress2;
                iModbusAddress2 = ModbusConvert.PlcAddressToZeroBasedAddress(40006);
                int instrumentID;
                // The instrument ID spans 40005 and 40006. It is kept in m_statusContact and
                // compared against every later GetSerialNumber reply.
                instrumentID = ExpressConvert.ShortsToInt(dmResponse.ReadRegisters[iModbusAddress], dmResponse.ReadRegisters[iModbusAddress2]);
                m_statusContact.InstrumentID = instrumentID;

                iModbusAddress = ModbusConvert.PlcAddressToZeroBasedAddress(40007);
                // Product and model names are read from 40007 and 40015, with ShortsToStr spanning
                // offsets start to start + 7, and trimmed before use.
                sValue = ExpressConvert.ShortsToStr(dmResponse.ReadRegisters, iModbusAddress, iModbusAddress + 7);
                m_sProductName = sValue.Trim(); // "Controller"
                iModbusAddress = ModbusConvert.PlcAddressToZeroBasedAddress(40015);
                sValue = ExpressConvert.ShortsToStr(dmResponse.ReadRegisters, iModbusAddress, iModbusAddress + 7);
                m_sModelName = sValue.Trim(); // "6PT"
                iModbusAddress = ModbusConvert.PlcAddressToZeroBasedAddress(40023);
                // The flow-rate register holds hundredths, so a raw 150 gives 1.5. The unit
                // defaults to cubic feet per minute and is read from 40041 only when the map
                // version at 40001 is 141 or higher and the string is not blank.
                fValue = dmResponse.ReadRegisters[iModbusAddress] / 100.0f;
                m_fFlowRate = fValue;

                iModbusAddress = ModbusConvert.PlcAddressToZeroBasedAddress(40001);
                m_msgBuilder.ModbusMapVersion = dmResponse.ReadRegisters[iModbusAddress];

                uomValue = UnitTypes.CubicFeetPerMinute;
                if (m_msgBuilder.ModbusMapVersion >= 141)
                {
                    iModbusAddress = ModbusConvert.PlcAddressToZeroBasedAddress(40041);
                    sValue = ExpressConvert.ShortsToStr(dmResponse.ReadRegisters, iModbusAddress, iModbusAddress + 1);
                    sValue = sValue.Trim();
                    if (sValue.Length > 0)
                    {
                        uomValue = new Units(sValue);
                    }
                }

                sValue = m_sModelName.ToUpper();
                // The product must be CONTROLLER in any letter case, and the model must contain
                // MINI or 6PT. A model of 6PT passes, and one containing neither fails. On failure
                // the status shows an error and OnTimeoutRestart is called with null event args,
                // so no setup commands are queued.
                if (!m_sProductName.ToUpper().Equals("CONTROLLER") || (sValue.IndexOf("MINI") < 0 && sValue.IndexOf("6PT") < 0))
                {
                    m_statusContact.DataCollectionErrorOccurred = true;
                    m_statusContact.MeasurementErrorOccurred = false;
                    m_statusContact.DriverMessage = string.Empty;
                    m_statusContact.ErrorMessages.Clear();
                    m_statusContact.ErrorMessages.Add(Strings.DriverStatusNotAMiniManifoldController);                        
                    this.UpdateDriverStatus();
                    Log(false, true, Strings.LogDriverRTInstrumentNotLorledorMiniManifoldController);
                    OnTimeoutRestart(sender, null);
                    return;
                }
                else
                {
                    m_ManifoldController = true;
                    iModbusAddress = ModbusConvert.PlcAddressToZeroBasedAddress(40024);
                    // The record count at 40024 decides in SendInitCommands whether a buffer
                    // download is queued.
                    m_NumberOfBufferRecords = dmResponse.ReadRegisters[iModbusAddress];
                    m_LastRecordCount = m_NumberOfBufferRecords;
                    if (m_cfgContact.DataBufferDownloadEnabled)
                    {
                        Log(true, false, string.Format(Strings.LogBufferDLRecordCount, m_NumberOfBufferRecords));
                    }
                    ConfigInstrument cfgInstrument;
                    cfgInstrument = InstrumentServices.Items.GetItemById(instrumentID);
                    // An unknown instrument ID gets a new catalogue entry built from the model
                    // name, flow rate and unit read above. If adding it fails, the method returns
                    // before SendInitCommands, so setup stops here. A known instrument only has
                    // its firmware version updated, and only when it differs.
                    if (cfgInstrument == null)
                    {
                        cfgInstrument = new ConfigInstrument(instrumentID, m_sModelName, InstrumentServices.MakeName(m_sModelName), ConfigInstrument.NeverDownloadedDate, fValue, uomValue, m_siFirmwareVersion, Strings.CalDueDateNotSupported);
                        if (cfgInstrument == null) { return; }
                        if (!InstrumentServices.Items.Add(cfgInstrument)) { return; }
                    }
                    else if (cfgInstrument.FirmwareVersion != m_siFirmwareVersion)
                    {
                        cfgInstrument.FirmwareVersion = m_siFirmwareVersion;
                        InstrumentServices.Update(cfgInstrument.InstrumentID);
                    }
                    this.UpdateDriverStatus();

                    SendInitCommands();
                }
            }
            catch (Exception ex)
            {
                Logging.DiagnosticServices.Log(ex);
            }
        }

        /// <summary>
        /// Decodes one live or buffered record and writes it through writer, returning false when
        /// the record is skipped. The record's manifold position picks the location for the sample
        /// time, volume and particle series. The position point uses m_inputManifoldPosition's
        /// settings, and analog channels use the contact's location. Past the early checks, any
        /// exception is logged and true is still returned, so a record that fails partway counts as
        /// saved.
        /// </summary>
        protected override bool SaveData(short[] arrDataRegs, bool isBuffered, ref DataSetWriter writer, ref bool stopBufferDownload, ref DateTime dtTimeStamp)
        {
            stopBufferDownload = false;

            if (m_cfgContact == null || m_statusContact == null) { return false; }

            try
            {
                int iChannel;
                ConfigInstrument cfgInstrument;

                cfgInstrument = InstrumentServices.Items.GetItemById(m_statusContact.InstrumentID);
                if (cfgInstrument == null) { return false; }

                iChannel = ModbusConvert.PlcAddressToZeroBasedAddress(30001);
                int dataRec;
                dataRec = ExpressConvert.ShortsToInt(arrDataRegs[iChannel], arrDataRegs[iChannel + 1]);
                // The timestamp comes from the two registers at 30001; it drives the duplicate
                // check and is stamped on every data point below.
                dtTimeStamp = ExpressConvert.IntToDateTime(dataRec);
                iChannel = ModbusConvert.PlcAddressToZeroBasedAddress(30007);
                byte statusRec;
                // Only the low byte of the register after 30007 is kept as the status, and bits
                // 0x10 and 0x20 are cleared before it is wrapped in Status.
                statusRec = (byte)arrDataRegs[iChannel + 1];
                iChannel = ModbusConvert.PlcAddressToZeroBasedAddress(30005);
                int manifoldPosition;
                manifoldPosition = ExpressConvert.ShortsToInt(arrDataRegs[iChannel], arrDataRegs[iChannel + 1]);
                int locationID;
                // The position-to-location mapping comes from the position_NN_location parameters;
                // GetPositionLocationID describes the fallback for unset or unparsable values.
                locationID = GetPositionLocationID(manifoldPosition);
                statusRec = (byte)(statusRec & 0xEF);
                statusRec = (byte)(statusRec & 0xDF);
                Status dataStatus = new Status(statusRec);

                // Both the mapped location and the location the writer arrived with must exist in
                // LocationServices; otherwise the record is dropped with false.
                if (LocationServices.Items[locationID] == null) { return false; }

                if (LocationServices.Items[writer.LocationID] == null) { return false; }

                writer.LocationID = locationID;
                
                iChannel = ModbusConvert.PlcAddressToZeroBasedAddress(30003);
                int iSampleTime;
                // iChannel / 2 is multiplied back by 2 below, which gives iChannel itself when it
                // is even and the even offset just below it when it is odd.
                iSampleTime = (iChannel / 2);

                writer.DataType = DataTypes.SampleTime;
                writer.Units = m_inputSampleTime.Units;
                // An existing sample-time point at this timestamp marks the record as already
                // stored; stopBufferDownload is set so a buffer download can end there.
                if (writer.HasDataPoint(dtTimeStamp))
                {
                    stopBufferDownload = true;
                    this.Log(false, false, string.Format(DortaTra.Core.Strings.RTDuplicateDataPoint, dtTimeStamp.ToString()));
                    return false;
                }

                // Live records not newer than m_LastUTCStartTimeStamp are dropped; buffered
                // records skip this test.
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

                // Sample time is written as the raw integer from its two registers, in the units
                // of m_inputSampleTime.
                dataRec = ExpressConvert.ShortsToInt(arrDataRegs[iSampleTime * 2], arrDataRegs[iSampleTime * 2 + 1]);
                DataPoint DataPointToBeWritten;
                DataPointToBeWritten = new DataPoint(dataRec, dtTimeStamp, dataStatus);
                writer.WriteDataPoint(DataPointToBeWritten);

                // sampleDuration ends up holding the sampled volume in cubic feet: the sample time
                // in minutes times the flow rate in cubic feet per minute, so 10 minutes at 1.5
                // gives 15. With no flow rate it stays 0, which turns off the normalized and mass
                // outputs and is also what Summation.Add receives.
                double sampleDuration;
                sampleDuration = 0;
                if (cfgInstrument.FlowRate > float.Epsilon)
                {
                    double dSampleDuration = UnitServices.Convert(dataRec, m_inputSampleTime.Units, UnitTypes.Minutes);
                    sampleDuration = dSampleDuration * UnitServices.Convert(cfgInstrument.FlowRate, cfgInstrument.FlowRateUnits, UnitTypes.CubicFeetPerMinute);

                    m_inputSampleVolume.CopySettingsTo(writer);
                    writer.LocationID = locationID;
                    DataPointToBeWritten = new DataPoint(sampleDuration, dtTimeStamp, dataStatus);
                    writer.WriteDataPoint(DataPointToBeWritten);
                }

                // Unlike the other series, writer.LocationID is not reassigned after this copy, so
                // the position point takes the location carried by the manifold-position settings.
                m_inputManifoldPosition.CopySettingsTo(writer);
                DataPointToBeWritten = new DataPoint(manifoldPosition, dtTimeStamp, dataStatus);
                writer.WriteDataPoint(DataPointToBeWritten);

                // Summation settings are re-read from properties for this record's position each
                // time, so property changes apply without re-initialising. Positions outside 1 to
                // 6, or without a Summation object, skip this step.
                if (manifoldPosition > 0 && manifoldPosition <= MaxManifoldPosition && m_SummationObjPerManifoldPos?[manifoldPosition] != null)
                {
                    m_SummationObjPerManifoldPos[manifoldPosition].SumType = (PropertyManager.Get("summation_method_rolling", true)) ? Summation.SummationType.Rolling : Summation.SummationType.Block;
                    m_SummationObjPerManifoldPos[manifoldPosition].VolumeToCheck = PropertyManager.Get("summation_volume", 1.0);
                    int iUomID;
                    iUomID = (int)UnitTypeID.FeetCubed;
                    iUomID = PropertyManager.Get("summation_volume_unit", iUomID);
                    Units m_SumUOM;
                    m_SumUOM = new Units(UnitServices.TypeIDToTypeString((UnitTypeID)iUomID));
                    m_SummationObjPerManifoldPos[manifoldPosition].VolumeToCheckUnit = m_SumUOM;
                }

                // Each bit of validBits marks one channel, lowest bit first. With a map version
                // below 138 no such register is read, so every channel counts as valid. For
                // example, 0b101 marks channels 0 and 2 valid and channel 1 failed.
                ushort validBits = UInt16.MaxValue;
                if (m_msgBuilder.ModbusMapVersion >= 138)
                {
                    iChannel = ModbusConvert.PlcAddressToZeroBasedAddress(30074);
                    validBits = (ushort)arrDataRegs[iChannel];
                }
                bool isBitEnabled;
                int prevParticleCount = -1;
                int channelSelected = -1;
                int sum = 0;

                iChannel = ModbusConvert.PlcAddressToZeroBasedAddress(30009);
                int index = 0;
                int thruAddress;
                thruAddress = ModbusConvert.PlcAddressToZeroBasedAddress(30039);
                for (; iChannel <= thruAddress; iChannel = iChannel + 2)
                {
                    isBitEnabled = (validBits & 0x1) == 1;
                    validBits = (ushort)ExpressConvert.ShiftRightInt(validBits, 1);
                    if(m_inputCumulativeParticleChannels[index].Enabled == true)
                    {
                        m_inputCumulativeParticleChannels[index].CopySettingsTo(writer);
                        writer.LocationID = locationID;
                        if (isBitEnabled)
                        {                            
                            dataRec = ExpressConvert.ShortsToInt(arrDataRegs[iChannel], arrDataRegs[iChannel + 1]);
                            DataPointToBeWritten = new DataPoint(dataRec, dtTimeStamp, dataStatus);
                            writer.WriteDataPoint(DataPointToBeWritten);
                            // The differential count is the previous valid channel's cumulative
                            // count minus this one, written under the previous channel's
                            // differential series. The last valid channel gets its own cumulative
                            // count after the loop. Counts of 1000, 400 and 50 give differentials
                            // of 600, 350 and 50.
                            if (prevParticleCount > -1)
                            {
                                m_inputDifferentialParticleChannels[channelSelected].CopySettingsTo(writer);
                                writer.LocationID = locationID;

                                DataPointToBeWritten = new DataPoint(prevParticleCount - dataRec, dtTimeStamp, dataStatus);
                                writer.WriteDataPoint(DataPointToBeWritten);

                                prevParticleCount = dataRec;
                                channelSelected = index;
                            }
                            else
                            {
                                prevParticleCount = dataRec;
                                channelSelected = index;
                            }
                            // Summation runs only for continuous collection with a valid position.
                            // When Add returns true a total is ready in sum; it is written to this
                            // channel's summation series and then reset.
                            if (writer.DataCollectionType.Equals(DataCollectionTypes.Continuous) && manifoldPosition > 0 && manifoldPosition <= MaxManifoldPosition && m_SummationObjPerManifoldPos[manifoldPosition] != null)
                            {
                                if (m_SummationObjPerManifoldPos[manifoldPosition].Add(index, dataRec, sampleDuration, dtTimeStamp, ref sum))
                                {
                                    m_inputSummationParticleChannels[index].CopySettingsTo(writer);
                                    writer.LocationID = locationID;
                                    
                                    DataPointToBeWritten = new DataPoint(sum, dtTimeStamp, dataStatus);
                                    writer.WriteDataPoint(DataPointToBeWritten);
                                    sum = 0;
                                }
                            }
                        }
                        else
                        {
                            // A failed channel is marked Suspended with a sensor-failure status
                            // and dataRec is zeroed; the normalized series below receives the same
                            // status.
                            dataRec = 0;
                            writer.WriteStatus(DataCollectionState.Suspended, DortaTra.Core.Strings.DataCollectionErrorSensorFailure, dtTimeStamp);
                        }

                        m_inputCumulativeNormalizedParticleChannels[index].CopySettingsTo(writer);
                        writer.LocationID = locationID;                                        
                        // The normalized count is the count divided by the sampled volume, so 400
                        // over 15 cubic feet gives about 26.7. It needs the valid bit and a
                        // non-zero volume.
                        if (isBitEnabled && sampleDuration > double.Epsilon)
                        {
                            double volume;
                            volume = dataRec / sampleDuration;
                            DataPointToBeWritten = new DataPoint(volume, dtTimeStamp, dataStatus);
                            writer.WriteDataPoint(DataPointToBeWritten);

                            // The product name stored by OnResponseDeviceInfo, when its identity
                            // check passed, is some casing of Controller, so this branch runs for
                            // it. Mass concentration converts the normalized count from the
                            // normalized channel's units to particles per cubic metre and
                            // multiplies it by the bin mass set in GetDataTypes.
                            if (!m_sProductName.Equals("LPC"))
                            {
                                double particlesPerCubicMeter = UnitServices.Convert(volume, writer.Units, UnitTypes.ParticlesPerCubicMeter);
                                double ugPerCubicMeter = m_ParticleMass[index] * particlesPerCubicMeter; // ug/m3                                    
                                m_inputIAQMassConcentrationChannels[index].CopySettingsTo(writer);
                                writer.LocationID = locationID;
                                DataPointToBeWritten = new DataPoint(ugPerCubicMeter, dtTimeStamp, dataStatus);
                                writer.WriteDataPoint(DataPointToBeWritten);
                            }
                        }
                        else
                        {
                            writer.WriteStatus(DataCollectionState.Suspended, DortaTra.Core.Strings.DataCollectionErrorSensorFailure, dtTimeStamp);
                        }
                    }
                    index++;
                }
                if (prevParticleCount > -1)
                {
                    m_inputDifferentialParticleChannels[channelSelected].CopySettingsTo(writer);
                    writer.LocationID = locationID;
                    DataPointToBeWritten = new DataPoint(prevParticleCount, dtTimeStamp, dataStatus);
                    writer.WriteDataPoint(DataPointToBeWritten);
                }

                // Analog validity bits come from 30073 under the same version rule, and analog
                // values are filed under the contact's location rather than the mapped position.
                validBits = UInt16.MaxValue;
                if (m_msgBuilder.ModbusMapVersion >= 138)
                {
                    iChannel = ModbusConvert.PlcAddressToZeroBasedAddress(30073);
                    validBits = (ushort)arrDataRegs[iChannel];
                }
                index = 0;
                iChannel = ModbusConvert.PlcAddressToZeroBasedAddress(30041);
                thruAddress = ModbusConvert.PlcAddressToZeroBasedAddress(30071);
                for (; iChannel <= thruAddress; iChannel = iChannel + 2)
                {
                    isBitEnabled = (validBits & 0x1) == 1;
                    validBits = (ushort)ExpressConvert.ShiftRightInt(validBits, 1);
                    if(m_inputAnalogChannels[index].Enabled == true)
                    {
                        m_inputAnalogChannels[index].CopySettingsTo(writer);
                        writer.LocationID = m_cfgContact.LocationID;
                        if (isBitEnabled)
                        {
                            dataRec = ExpressConvert.ShortsToInt(arrDataRegs[iChannel], arrDataRegs[iChannel + 1]);
                            // The two registers are combined, their words swapped and the result
                            // passed to IntToFloat. The particle counts above are used as integers
                            // without this swap.
                            dataRec = ExpressConvert.SwapWords(dataRec);
                            double data;
                            data = ExpressConvert.IntToFloat(dataRec);
                            DataPointToBeWritten = new DataPoint(data, dtTimeStamp, dataStatus);
                            writer.WriteDataPoint(DataPointToBeWritten);
                        }
                        else
                        {
                            writer.WriteStatus(DataCollectionState.Suspended, DortaTra.Core.Strings.DataCollectionErrorSensorFailure, dtTimeStamp);
                        }
                    }
                    index++;
                }

            }
            catch (Exception ex)
            {
                Logging.DiagnosticServices.Log(ex);
            }

            return true;
        }

        /// <summary>
        /// Writes a Starting status for each data set this contact can produce, then resets the
        /// contact's other statuses. Each position from m_colManifoldPositionSequence is mapped to
        /// a location for sample time, volume and the five series of every enabled particle
        /// channel. Analog channels use the contact's location. SendInitCommands fills the
        /// sequence, so before it runs only the position and analog statuses are written.
        /// </summary>
        protected override void InitDataStatuses()
        {
            DataSetWriter writer = new DataSetWriter();
            DateTime timestamp;
            timestamp = DateTime.Now;
            writer.InstrumentContactID = m_statusContact.ContactID;
            writer.InstrumentID = m_statusContact.InstrumentID;
            writer.DataCollectionType = DataCollectionTypes.Continuous;
            writer.LocationID = m_cfgContact.LocationID;
            writer.InstrumentChannel = 0;
            m_inputManifoldPosition.CopySettingsTo(writer);
            writer.WriteStatus(DataCollectionState.Starting, timestamp);
            Bribelio.Core.Collections.SortedSet<int> sortedPositions = new Bribelio.Core.Collections.SortedSet<int>();
            sortedPositions.AddRange(m_colManifoldPositionSequence);

            foreach (int pos in sortedPositions)
            {
                int locationID = GetPositionLocationID(pos);               
                m_inputSampleTime.CopySettingsTo(writer);
                writer.LocationID = locationID;
                writer.WriteStatus(DataCollectionState.Starting, timestamp);
                m_inputSampleVolume.CopySettingsTo(writer);
                writer.LocationID = locationID;
                writer.WriteStatus(DataCollectionState.Starting, timestamp);
                for (int iIndex = 0; iIndex <= m_inputCumulativeParticleChannels.Length - 1; iIndex++)
                {
                    if(m_inputCumulativeParticleChannels[iIndex].Enabled == true)
                    {
                        m_inputCumulativeParticleChannels[iIndex].CopySettingsTo(writer);
                        writer.LocationID = locationID;
                        writer.WriteStatus(DataCollectionState.Starting, timestamp);
                        m_inputCumulativeNormalizedParticleChannels[iIndex].CopySettingsTo(writer);
                        writer.LocationID = locationID;
                        writer.WriteStatus(DataCollectionState.Starting, timestamp);
                        m_inputDifferentialParticleChannels[iIndex].CopySettingsTo(writer);
                        writer.LocationID = locationID;
                        writer.WriteStatus(DataCollectionState.Starting, timestamp);
                        m_inputIAQMassConcentrationChannels[iIndex].CopySettingsTo(writer);
                        writer.LocationID = locationID;
                        writer.WriteStatus(DataCollectionState.Starting, timestamp);
                        m_inputSummationParticleChannels[iIndex].CopySettingsTo(writer);
                        writer.LocationID = locationID;
                        writer.WriteStatus(DataCollectionState.Starting, timestamp);
                    }
                }
            }
            for (int iIndex = 0; iIndex <= m_inputAnalogChannels.Length - 1; iIndex++)
            {
                if(m_inputAnalogChannels[iIndex].Enabled == true)
                {
                    m_inputAnalogChannels[iIndex].CopySettingsTo(writer);
                    writer.LocationID = m_cfgContact.LocationID;
                    writer.WriteStatus(DataCollectionState.Starting, timestamp);
                }
            }
            // Every data set written above is passed in, so ResetInstrumentContactStatusesNotIn
            // only affects sets outside that list, such as positions dropped from the sequence or
            // channels now disabled.
            DataSetServices.ResetInstrumentContactStatusesNotIn(m_cfgContact.ContactID, writer.DataSetsLastWrittenTo);
            UpdateInstrumentAlarmStatus();
        }
        /// <summary>
        /// A Modbus exception reply becomes a DriverMsgTimeout for the command that was sent, so it
        /// follows the same timeout handler as a missing reply and is reported as handled; other
        /// messages go to the base class.
        /// </summary>
        public override bool HandleMessage(DriverMsg msg)
        {
            if (msg == null) { return false; }

            if (msg is DriverMsgResponseModbusException)
            {
                DriverMsgResponseModbusException dmResponse = (DriverMsgResponseModbusException)msg;
                OnTimeout(new DriverMsgTimeout(msg.DriverID, msg.Tag, dmResponse.CommandSent));

                return true;
            }

            return base.HandleMessage(msg);
        }

        /// <summary>
        /// Fills in the clock registers at send time. SetClockHigh converts DateTime.Now to an
        /// integer, keeps it in its tag and writes element 1. SetClockLow writes element 0 of the
        /// integer held in its own tag. Errors are logged and the message is still sent with
        /// whatever write value it already had.
        /// </summary>
        protected override bool SendMessage(DriverMsg msg)
        {
            if (msg == null) { return false; }
            if (msg.Tag == null) { return false; }

            try
            {
                DriverMsgTagRt driverMsgTag = (DriverMsgTagRt)msg.Tag;

                switch ((LorledorStarModbusMsgCommandID)driverMsgTag.CommandID)
                {
                    case LorledorStarModbusMsgCommandID.SetClockHigh:
                        DriverMsgCommandModbusWriteReg dmCmdContHigh = (DriverMsgCommandModbusWriteReg)msg;
                        driverMsgTag.Tag = DortaTra.Core.ExpressConvert.DateTimeToInt(DateTime.Now);
                        dmCmdContHigh.WriteValue = DortaTra.Core.ExpressConvert.IntToShorts((int)driverMsgTag.Tag)[1];
                        
                        break;
                    case LorledorStarModbusMsgCommandID.SetClockLow:
                        DriverMsgCommandModbusWriteReg dmCmdContLow = (DriverMsgCommandModbusWriteReg)msg;
                        dmCmdContLow.WriteValue = DortaTra.Core.ExpressConvert.IntToShorts((int)driverMsgTag.Tag)[0];
                        
                        break;
                }
            }
            catch (Exception ex)
            {
                Logging.DiagnosticServices.Log(ex);
            }

            return base.SendMessage(msg);
        }

        /// <summary>
        /// Maps a manifold position to a location ID through position_NN_location, so position 2
        /// reads position_02_location. Without driver config, or with an empty value, the position
        /// number itself is returned. A non-numeric value makes TryParse set the result to 0.
        /// </summary>
        protected override int GetPositionLocationID(int iPosition)
        {
            string sValue;
            int locationID = iPosition;            

            if (m_cfgDriver == null) { return locationID; }

            sValue = string.Format(ParamPositionLocationFormatKey, iPosition);
            sValue = m_cfgDriver.Parameters.get_Param(sValue);
           
            if (sValue.Length > 0)
            {
                int.TryParse(sValue, out locationID);
            }

            return locationID;

        }

        #endregion methods

    }
}
