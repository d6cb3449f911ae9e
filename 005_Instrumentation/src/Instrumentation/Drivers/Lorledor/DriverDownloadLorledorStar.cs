/*
 * Downloads stored sample records from a particle-counting instrument over Modbus register reads
 * and writes them into data sets, deriving sample volume, normalized, differential,
 * mass-concentration and summation values along the way. Start queues a device-info read. Its
 * reply picks or creates the instrument configuration and queues, in order, a stop, the channel
 * enable, type and unit reads, an optional location-name read and then one set-index/get-data pair
 * per record. Each reply handler queues the next step, so the driver advances as a chain of
 * callbacks over shared fields such as the channel settings arrays, the location name list and the
 * record index. After the last record, unknown locations chosen for syncing are written back to
 * the instrument and a cancelable clear-data command is sent. OnFinished and Stop then close out
 * the data sets.
 */
using System;
using System.Collections;
using System.ComponentModel;
using System.Globalization;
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
using DortaTra.DataStructures.Locations;
using Logging;
using Strings = DortaTra.Core.Strings;

namespace Instrumentation.Drivers.Lorledor
{
    /// <summary>
    /// Runs one download session per Start call. All session state lives in the fields at the
    /// bottom and is reset by Start. Each QueueMessage call names the handler that continues the
    /// sequence when its reply arrives.
    /// </summary>
    public class DriverDownloadLorledorStar : DriverDownload
    {
        #region Construction / Destruction

        /// <summary>
        /// Builds the fixed 16-slot settings arrays for the particle and analog channels.
        /// Cumulative counts are the only particle inputs read straight from registers. The
        /// normalized, differential, mass-concentration and summation slots, like the sample
        /// volume, are flagged virtual because SaveData computes them. Types and Enabled flags are
        /// filled in later from the instrument's configuration replies.
        /// </summary>
        public DriverDownloadLorledorStar()
        {
            m_msgBuilder = new LorledorStarModbusMsgBuilder();
            m_inputSampleTime = new InstrumentDataInputSettings();
            m_inputSampleTime.Enabled = true;
            m_inputSampleTime.DataType = DataTypes.SampleTime;
            m_inputSampleVolume = new InstrumentDataInputSettings();
            m_inputSampleVolume.Enabled = true;
            m_inputSampleVolume.DataType = DataTypes.SampleVolume;
            m_inputSampleVolume.Units = UnitTypes.FeetCubed;
            m_inputSampleVolume.VirtualFlag = true;

            int i;
            InstrumentDataInputSettings inputCumulativeParticleChannel;
            for (i = 0; i <= m_inputCumulativeParticleChannels.Length - 1; i++)
            {
                inputCumulativeParticleChannel = new InstrumentDataInputSettings();
                inputCumulativeParticleChannel.Units = UnitTypes.Count;
                m_inputCumulativeParticleChannels[i] = inputCumulativeParticleChannel;
            }

            for (i = 0; i <= m_inputCumulativeNormalizedParticleChannels.Length - 1; i++)
            {
                inputCumulativeParticleChannel = new InstrumentDataInputSettings();
                inputCumulativeParticleChannel.Units = UnitTypes.ParticlesPerCubicFoot;
                inputCumulativeParticleChannel.VirtualFlag = true;
                m_inputCumulativeNormalizedParticleChannels[i] = inputCumulativeParticleChannel;
            }

            for (i = 0; i <= m_inputDifferentialParticleChannels.Length - 1; i++)
            {
                inputCumulativeParticleChannel = new InstrumentDataInputSettings();
                inputCumulativeParticleChannel.Units = UnitTypes.Count;
                inputCumulativeParticleChannel.VirtualFlag = true;
                m_inputDifferentialParticleChannels[i] = inputCumulativeParticleChannel;
            }

            for (i = 0; i <= m_inputIAQMassConcentrationChannels.Length - 1; i++)
            {
                inputCumulativeParticleChannel = new InstrumentDataInputSettings();
                inputCumulativeParticleChannel.Units = UnitTypes.MicrogramsPerCubicMeter;
                inputCumulativeParticleChannel.VirtualFlag = true;
                m_inputIAQMassConcentrationChannels[i] = inputCumulativeParticleChannel;
            }

            for (i = 0; i <= m_inputSummationParticleChannels.Length - 1; i++)
            {
                inputCumulativeParticleChannel = new InstrumentDataInputSettings();
                inputCumulativeParticleChannel.Units = UnitTypes.Count;
                inputCumulativeParticleChannel.VirtualFlag = true;
                m_inputSummationParticleChannels[i] = inputCumulativeParticleChannel;
            }

            for (i = 0; i <= m_inputAnalogChannels.Length - 1; i++)
            {
                m_inputAnalogChannels[i] = new InstrumentDataInputSettings();
            }

            // Particle mass starts at zero for every slot and is only filled in by the
            // GetDataTypes reply.
            for (i = 0; i <= m_ParticleMass.Length - 1; i++)
            {
                m_ParticleMass[i] = 0.0;
            }

            // Handlers are cached in readonly fields so every QueueMessage call passes the same
            // delegate instance instead of converting the method group anew each time.
            m_delResponseDeviceInfo = OnResponseDeviceInfo;
            m_delResponseDataConfig = OnResponseDataConfig;
            m_delResponseLocations = OnResponseLocations;
            m_delResponseSetRecordIndex = OnResponseSetRecordIndex;
            m_delResponseData = OnResponseData;
            m_delResponseClearData = OnResponseClearData;
            m_cfgInstrument = null;
            m_dataSetWriter = new DataSetWriter();
            m_colLocationNames = new ArrayList();
            m_colSyncLocIndexes = new ArrayList();
            // Overwritten by the device-info reply from register 40004; it matters only for the
            // byte-swap check in SendSyncLocationsCommands.
            m_siFirmwareVersion = 100;
            m_sProductName = string.Empty;
            m_bAreLocationNamesHalved = false;
            m_iLocationNameCount = 0;
            m_siRecordCount = 0;
            m_siRecordIndex = 0;
            m_dtLastDownloadedTimeStamp = DateTime.MinValue;
            m_dtRecordTimeStampFirst = DateTime.MinValue;
            m_dtRecordTimeStampLast = DateTime.MinValue;
        }

        #endregion

        #region Instrument Commands

        /// <summary>
        /// Returns false without queuing anything if the message builder or a collection is
        /// missing, or if the base start fails. Otherwise it clears every per-download field, so a
        /// restarted driver does not mix records, location names or sync indexes from an earlier
        /// run. It then queues the device-info read whose reply drives the rest of the sequence.
        /// </summary>
        public override bool Start()
        {
            if (m_msgBuilder == null || m_colLocationNames == null || m_colSyncLocIndexes == null)
                return false;

            if (!(base.Start()))
                return false;

            if (m_msgBuilder != null)
            {
                m_msgBuilder.DeviceAddress = m_iInstrumentAddress;
                m_msgBuilder.DriverID = DriverID;
                // The map version starts at 100 for the device-info request. OnResponseDeviceInfo
                // replaces it with the value read from the instrument before any of the version
                // checks in this class run.
                m_msgBuilder.ModbusMapVersion = 100;
            }

            m_cfgInstrument = null;
            // Forgets data sets from a previous run, so Stop and SaveData do not write Stopped
            // statuses to them.
            m_dataSetWriter.DataSetsLastWrittenTo.Clear();
            m_siRecordCount = 0;
            m_siRecordIndex = 0;
            m_dtLastDownloadedTimeStamp = DateTime.MinValue;
            m_dtRecordTimeStampFirst = DateTime.MinValue;
            m_dtRecordTimeStampLast = DateTime.MinValue;

            m_siFirmwareVersion = 100;
            m_sProductName = string.Empty;
            m_bAreLocationNamesHalved = false;
            m_colLocationNames.Clear();
            m_colSyncLocIndexes.Clear();

            var cmdId = LorledorStarModbusMsgCommandID.GetDeviceInfo;
            // The device-info reply goes to OnResponseDeviceInfo with the small timeout; nothing
            // else is queued until that reply is handled.
            QueueMessage(m_msgBuilder.BuildMessage(cmdId), Convert.ToInt32(cmdId), 0, MaxRetries, TimeoutSmall, m_delResponseDeviceInfo, null);
            Log(false, false, Strings.LogDataDownloadInstrumentInfo);
            return true;
        }

        /// <summary>
        /// After base.Stop, returns at once if DriverState already reads Stopped, so a second Stop
        /// does nothing. Otherwise it marks the driver stopped and closes out every data set
        /// written during the download with a Stopped status stamped at the last saved record's
        /// time. It then empties the list.
        /// </summary>
        public override void Stop()
        {
            base.Stop();

            if (DriverState == DriverState.Stopped)
                return;

            UpdateDriverState(DriverState.Stopped);

            if (m_dataSetWriter.DataSetsLastWrittenTo.Count > 0)
            {
                // A separate writer takes each data set's settings in turn, so m_dataSetWriter's
                // settings are not overwritten while its list is being iterated.
                var writer = new DataSetWriter();
                foreach (CurrentData data in m_dataSetWriter.DataSetsLastWrittenTo)
                {
                    writer.CopySettingsFrom(data);
                    writer.WriteStatus(DataCollectionState.Stopped, m_dtLastDownloadedTimeStamp);
                }
                m_dataSetWriter.DataSetsLastWrittenTo.Clear();
            }
        }

        #endregion

        #region Response Handlers

        /// <summary>
        /// Parses the device-info register block, turning each PLC-style holding-register address
        /// into an index into ReadRegisters. It must finish setting ModbusMapVersion, the product
        /// name and the location-name layout before SendInitCommands, because the queued requests
        /// and later handlers branch on them. An exception is logged; if it happens before
        /// SendInitCommands, nothing further is queued from this handler.
        /// </summary>
        private void OnResponseDeviceInfo(object sender, EventArgsDriverMsgResponse e)
        {
            if (e == null)
                return;

            if (e.Message == null)
                return;

            try
            {
                var modbusMsg = (DriverMsgResponseModbusReadRegs)e.Message;
                if (modbusMsg.ReadRegisters == null)
                    return;

                if (modbusMsg.ReadRegisters.Length == 0)
                    return;

                int nDeviceRegAddress;
                string sDeviceModel, sTempString;
                float flArFlowRate, flViewVolume;
                Units tuArFlowRateUnits;

                nDeviceRegAddress = ModbusConvert.PlcAddressToZeroBasedAddress(40005);
                // The device type is a 32-bit value built from the registers at 40005 and 40006.
                // It is the ID used below to look up or create the instrument configuration.
                int nDeviceType = ExpressConvert.ShortsToInt(modbusMsg.ReadRegisters[nDeviceRegAddress],
                    modbusMsg.ReadRegisters[nDeviceRegAddress + 1]);

                nDeviceRegAddress = ModbusConvert.PlcAddressToZeroBasedAddress(40007);
                // The product name spans eight registers, from the start index through start+7. It
                // is trimmed so surrounding spaces do not defeat the exact comparisons with "LPC"
                // used throughout this class.
                sTempString = ExpressConvert.ShortsToStr(modbusMsg.ReadRegisters, nDeviceRegAddress,
                    nDeviceRegAddress + 7);
                m_sProductName = sTempString.Trim();

                nDeviceRegAddress = ModbusConvert.PlcAddressToZeroBasedAddress(40015);
                sTempString = ExpressConvert.ShortsToStr(modbusMsg.ReadRegisters, nDeviceRegAddress,
                    nDeviceRegAddress + 7);
                sDeviceModel = sTempString.Trim();

                nDeviceRegAddress = ModbusConvert.PlcAddressToZeroBasedAddress(40023);
                // The flow rate is read from a single register. For products other than LPC it is
                // scaled by 1/100, so a raw 100 becomes 1.00; LPC values are used as read. Its
                // units come from register 40041 further down.
                flArFlowRate = (float) modbusMsg.ReadRegisters[nDeviceRegAddress];
                if (!(m_sProductName.ToUpper().Equals("LPC")))
                    flArFlowRate /= 100.0f;

                nDeviceRegAddress = ModbusConvert.PlcAddressToZeroBasedAddress(40001);
                // The map version from 40001 gates the layout choices here and in the other
                // handlers: 138 for bit enable flags and location names, 141 for flow units, 142
                // for view volume and 148 for the halved name layout.
                m_msgBuilder.ModbusMapVersion = modbusMsg.ReadRegisters[nDeviceRegAddress];

                nDeviceRegAddress = ModbusConvert.PlcAddressToZeroBasedAddress(40004);
                m_siFirmwareVersion = modbusMsg.ReadRegisters[nDeviceRegAddress];

                nDeviceRegAddress = ModbusConvert.PlcAddressToZeroBasedAddress(40024);
                // The record count sets how many set-index/get-data pairs OnResponseData requests
                // and is reported in the detection event.
                m_siRecordCount = modbusMsg.ReadRegisters[nDeviceRegAddress];

                // From map 142 on, the view volume is read scaled by 1/100, so a raw 5000 gives
                // 50.0. Older maps use 100. SaveData applies it as a factor of ViewVolume/100 on
                // LPC sample volumes, so 100 leaves them unchanged.
                if (m_msgBuilder.ModbusMapVersion >= 142)
                {
                    nDeviceRegAddress = 40040;
                    nDeviceRegAddress = ModbusConvert.PlcAddressToZeroBasedAddress(nDeviceRegAddress);
                    flViewVolume = modbusMsg.ReadRegisters[nDeviceRegAddress] / 100.0f;
                }
                else
                    flViewVolume = 100.0f;

                tuArFlowRateUnits = UnitTypes.CubicFeetPerMinute;
                // Flow-rate units default to cubic feet per minute. From map 141 on, a non-empty
                // two-register unit string overrides them.
                if (m_msgBuilder.ModbusMapVersion >= 141)
                {
                    nDeviceRegAddress = ModbusConvert.PlcAddressToZeroBasedAddress(40041);
                    sTempString = ExpressConvert.ShortsToStr(modbusMsg.ReadRegisters, nDeviceRegAddress,
                        nDeviceRegAddress + 1);
                    sTempString = sTempString.Trim();
                    if (sTempString.Length > 0)
                        tuArFlowRateUnits = new Units(sTempString);
                }

                m_bAreLocationNamesHalved = false;
                // From map 148 on, bit value 8 of register 40050 selects the halved location-name
                // layout. That layout uses two registers per name instead of four and allows up to
                // 400 names instead of 200.
                if (m_msgBuilder.ModbusMapVersion >= 148)
                {
                    nDeviceRegAddress = ModbusConvert.PlcAddressToZeroBasedAddress(40050);
                    if ((modbusMsg.ReadRegisters[nDeviceRegAddress] & 8) != 0)
                        m_bAreLocationNamesHalved = true;
                }

                // Reuses an existing configuration for this device type, which keeps its stored
                // flow and view-volume settings. Otherwise it creates one marked as never
                // downloaded, gives it the view volume just read, and adds it. If the add fails
                // the handler returns without sending the init commands or raising the event.
                m_cfgInstrument = InstrumentServices.Items.GetItemById(nDeviceType);
                if (m_cfgInstrument == null)
                {
                    m_cfgInstrument = new ConfigInstrument(nDeviceType, sDeviceModel,
                        InstrumentServices.MakeName(sDeviceModel), ConfigInstrument.NeverDownloadedDate, flArFlowRate,
                        tuArFlowRateUnits);
                    if (m_cfgInstrument == null)
                        return;

                    m_cfgInstrument.ViewVolume = flViewVolume;
                    if (!InstrumentServices.Items.Add(m_cfgInstrument))
                        return;
                }

                // The init commands are queued before the detection event is raised. The event
                // carries the configuration, the address and the record count from register 40024.
                SendInitCommands();

                EventArgsDetectInstrument detectArgs = new EventArgsDetectInstrument(m_cfgInstrument,
                    m_iInstrumentAddress, m_siRecordCount, 0, 0);
                RaiseDetectedInstrumentEvent(detectArgs);
            }
            catch (Exception ex)
            {
                DiagnosticServices.Log(ex);
            }
        }

        /// <summary>
        /// Shared handler for the enables, types and units replies; the command ID stored in the
        /// sent message's tag selects the branch. The branches depend on one another: GetDataTypes
        /// reads the Enabled flags set by the GetDataEnables reply, and both write into the same
        /// per-slot settings objects that SaveData later copies into the writer.
        /// </summary>
        private void OnResponseDataConfig(object sender, EventArgsDriverMsgResponse e)
        {
            if (e == null)
                return;

            if (e.Message == null)
                return;

            if (e.Message.CommandSent == null)
                return;

            if (((DriverMsg)e.Message.CommandSent).Tag == null)
                return;

            try
            {
                var sentTag = (DriverMsgTagDownload)((DriverMsg)e.Message.CommandSent).Tag;

                short[] rawReg;
                if (e.Message is DriverMsgResponseModbusReadRegs)
                    rawReg = ((DriverMsgResponseModbusReadRegs)e.Message).ReadRegisters;
                else
                    rawReg = null;
                
                switch ((LorledorStarModbusMsgCommandID)sentTag.CommandID)
                {
                    case LorledorStarModbusMsgCommandID.GetDataEnables:

                        #region Local Variables

                        int iFirstPlcReadAddr,
                            iLastPlcReadAddr,
                            iFirstPlcRegisterAddr,
                            iChanIdx;
                        Boolean bChannelEnabled;
                        InstrumentDataInputSettings tempDataInput;

                        #endregion

                        iChanIdx = 0;

                        #region Particle Channels

                        // There are sixteen channel slots. Register pairs run from 30009 to 30039
                        // in steps of two, and iChanIdx counts the slot.
                        iFirstPlcReadAddr = ModbusConvert.PlcAddressToZeroBasedAddress(30009);
                        iLastPlcReadAddr = ModbusConvert.PlcAddressToZeroBasedAddress(30039);
                        for (iFirstPlcRegisterAddr = iFirstPlcReadAddr; iFirstPlcRegisterAddr <= iLastPlcReadAddr;
                            iFirstPlcRegisterAddr += 2)
                        {
                            // From map 138 on, bit 0 of the second register in the pair enables
                            // the channel. Older maps treat any non-zero first register as
                            // enabled. One flag drives all five particle arrays for the slot.
                            if (m_msgBuilder.ModbusMapVersion >= 138)
                                bChannelEnabled = (rawReg[iFirstPlcRegisterAddr + 1] & 1) == 1;
                            else
                                bChannelEnabled = rawReg[iFirstPlcRegisterAddr] != 0;

                            tempDataInput = m_inputCumulativeParticleChannels[iChanIdx];
                            tempDataInput.Enabled = bChannelEnabled;

                            tempDataInput = m_inputCumulativeNormalizedParticleChannels[iChanIdx];
                            tempDataInput.Enabled = bChannelEnabled;

                            tempDataInput = m_inputDifferentialParticleChannels[iChanIdx];
                            tempDataInput.Enabled = bChannelEnabled;

                            tempDataInput = m_inputIAQMassConcentrationChannels[iChanIdx];
                            tempDataInput.Enabled = bChannelEnabled;

                            tempDataInput = m_inputSummationParticleChannels[iChanIdx];
                            tempDataInput.Enabled = bChannelEnabled;

                            iChanIdx++;
                        }

                        #endregion

                        iChanIdx = 0;

                        #region Analog Channels

                        // Analog slots use the same pair layout over 30041 to 30071, again sixteen
                        // entries, each setting one analog slot's flag.
                        iFirstPlcReadAddr = ModbusConvert.PlcAddressToZeroBasedAddress(30041);
                        iLastPlcReadAddr = ModbusConvert.PlcAddressToZeroBasedAddress(30071);
                        for (iFirstPlcRegisterAddr = iFirstPlcReadAddr; iFirstPlcRegisterAddr <= iLastPlcReadAddr;
                            iFirstPlcRegisterAddr += 2)
                        {
                            if (m_msgBuilder.ModbusMapVersion >= 138)
                                bChannelEnabled = (rawReg[iFirstPlcRegisterAddr + 1] & 1) == 1;
                            else
                                bChannelEnabled = rawReg[iFirstPlcRegisterAddr] != 0;

                            tempDataInput = m_inputAnalogChannels[iChanIdx];
                            tempDataInput.Enabled = bChannelEnabled;

                            iChanIdx++;
                        }

                        #endregion
                        
                        break;
                    case LorledorStarModbusMsgCommandID.GetDataTypes:

                        #region Local Variables

                        string sDataType, s_AvgParticleSize;
                        Double d_AvgParticleSize, flLastPartSize, DefaultParticleDensity;
                        int iLastPtclChannel, nPtclCount;

                        #endregion

                        // An LPC records liquid sample volume; any other product uses
                        // SampleVolume. The type is reassigned on every run, so a change of
                        // product between downloads is picked up.
                        if (m_sProductName.Equals("LPC"))
                            m_inputSampleVolume.DataType = DataTypes.LiquidSampleVolume;
                        else
                            m_inputSampleVolume.DataType = DataTypes.SampleVolume;

                        iLastPtclChannel = -1;
                        flLastPartSize = 0;
                        nPtclCount = 0;
                        // Particle density comes from the particle_density property, default 2.5.
                        // It is turned into text here and parsed back in each mass calculation
                        // below; if parsing fails, the calculation uses 2.5.
                        s_AvgParticleSize = PropertyManager.Get("particle_density",  2.5).ToString();
                        DefaultParticleDensity = 0.0;

                        #region Particle Channels

                        iChanIdx = 0;
                        iFirstPlcReadAddr = ModbusConvert.PlcAddressToZeroBasedAddress(30009);
                        iLastPlcReadAddr = ModbusConvert.PlcAddressToZeroBasedAddress(30039);
                        for (iFirstPlcRegisterAddr = iFirstPlcReadAddr; iFirstPlcRegisterAddr <= iLastPlcReadAddr;
                            iFirstPlcRegisterAddr += 2)
                        {
                            // Only slots enabled by the GetDataEnables reply are examined, and
                            // disabled slots keep their earlier types. iChanIdx still advances for
                            // every pair, so slots stay aligned with register pairs.
                            if (m_inputCumulativeParticleChannels[iChanIdx].Enabled) {
                                #region Read Channel Assignments

                                // get the data type
                                sDataType = ExpressConvert.ShortsToStr(rawReg, iFirstPlcRegisterAddr, iFirstPlcRegisterAddr + 1);

                                // is it a particle data type
                                if (DataType.IsParticleCount(sDataType))
                                {
                                    // nPtclCount counts particle channels and sizes the Summation
                                    // object built after the analog loop. The channel size is
                                    // parsed from the type string and used to derive the type of
                                    // each related array for this slot.
                                    nPtclCount++;
                                    d_AvgParticleSize = ExpressConvert.StringToFloat(sDataType, true);
                                    m_inputDifferentialParticleChannels[iChanIdx].DataType = DataType.CreateDifferentialParticleCountType(d_AvgParticleSize);
                                    m_inputSummationParticleChannels[iChanIdx].DataType = DataType.CreateSummationParticleCountType(d_AvgParticleSize);

                                    // if particle type set the type according to the product type
                                    if (m_sProductName.Equals("LPC"))
                                    {
                                        // LPC slots get liquid count types and no
                                        // mass-concentration type or particle mass. SaveData
                                        // writes mass concentration only for other products.
                                        m_inputCumulativeParticleChannels[iChanIdx].DataType = DataType.CreateLiquidParticleCountType(d_AvgParticleSize);
                                        m_inputCumulativeNormalizedParticleChannels[iChanIdx].DataType = DataType.CreateLiquidNormalizedParticleCountType(d_AvgParticleSize);
                                    }
                                    else
                                    {
                                        m_inputCumulativeParticleChannels[iChanIdx].DataType = DataType.CreateAirborneParticleCountType(d_AvgParticleSize);
                                        m_inputCumulativeNormalizedParticleChannels[iChanIdx].DataType = DataType.CreateAirborneNormalizedParticleCountType(d_AvgParticleSize);
                                        m_inputIAQMassConcentrationChannels[iChanIdx].DataType = DataType.CreateIAQMassConcentrationType(d_AvgParticleSize);
                                        
                                        // A channel's mass needs the next particle channel's size,
                                        // so each new particle channel completes the mass of the
                                        // previous one. With enabled sizes 0.3, 0.5 and 1.0, slot
                                        // 0 gets CalcParticleMass(0.3, 0.5, density) when slot 1
                                        // is reached. Slot 1 gets (0.5, 1.0, density) when slot 2
                                        // is reached.
                                        if (iLastPtclChannel > -1)
                                        {
                                            m_ParticleMass[iLastPtclChannel] =
                                                Double.TryParse(s_AvgParticleSize, out DefaultParticleDensity)
                                                    ? Math.CalcParticleMass(flLastPartSize, d_AvgParticleSize, DefaultParticleDensity)
                                                    : Math.CalcParticleMass(flLastPartSize, d_AvgParticleSize, 2.5);
                                            iLastPtclChannel = iChanIdx;
                                            flLastPartSize = d_AvgParticleSize;
                                        }
                                        else
                                        {
                                            iLastPtclChannel = iChanIdx;
                                            flLastPartSize = d_AvgParticleSize;
                                        }
                                    }
                                }
                                else
                                {
                                    // A slot whose type string is not a particle count is switched
                                    // off in every particle array and given type None, so SaveData
                                    // writes nothing for it.
                                    m_inputCumulativeParticleChannels[iChanIdx].Enabled = false;
                                    m_inputCumulativeParticleChannels[iChanIdx].DataType = DataTypes.None;
                                    m_inputCumulativeNormalizedParticleChannels[iChanIdx].Enabled = false;
                                    m_inputCumulativeNormalizedParticleChannels[iChanIdx].DataType = DataTypes.None;
                                    m_inputDifferentialParticleChannels[iChanIdx].Enabled = false;
                                    m_inputDifferentialParticleChannels[iChanIdx].DataType = DataTypes.None;
                                    m_inputIAQMassConcentrationChannels[iChanIdx].Enabled = false;
                                    m_inputIAQMassConcentrationChannels[iChanIdx].DataType = DataTypes.None;
                                    m_inputSummationParticleChannels[iChanIdx].Enabled = false;
                                    m_inputSummationParticleChannels[iChanIdx].DataType = DataTypes.None;
                                }

                                #endregion

                            }
                            iChanIdx++;
                        }
                        // The last particle channel has no following size, so its mass uses 0.0 as
                        // the second size. In the example above, slot 2 gets CalcParticleMass(1.0,
                        // 0.0, density).
                        if (iLastPtclChannel > -1)
                        {
                            m_ParticleMass[iLastPtclChannel] =
                                Double.TryParse(s_AvgParticleSize, out DefaultParticleDensity)
                                    ? Math.CalcParticleMass(flLastPartSize, 0.0, DefaultParticleDensity)
                                    : Math.CalcParticleMass(flLastPartSize, 0.0, 2.5);
                        }

                        #endregion

                        iChanIdx = 0;

                        #region Analog Channels

                        iFirstPlcReadAddr = ModbusConvert.PlcAddressToZeroBasedAddress(30041);
                        iLastPlcReadAddr = ModbusConvert.PlcAddressToZeroBasedAddress(30071);
                        for (iFirstPlcRegisterAddr = iFirstPlcReadAddr; iFirstPlcRegisterAddr <= iLastPlcReadAddr;
                            iFirstPlcRegisterAddr += 2)
                        {
                            // get the channel number assignment
                            sDataType = ExpressConvert.ShortsToStr(rawReg, iFirstPlcRegisterAddr, iFirstPlcRegisterAddr + 1);

                            // The analog type comes straight from the two-register string, and
                            // InstrumentChannel numbers slots from 1. Unlike the particle loop,
                            // every slot is assigned here regardless of its Enabled flag.
                            m_inputAnalogChannels[iChanIdx].DataType = new DataType(sDataType);
                            m_inputAnalogChannels[iChanIdx].InstrumentChannel = (short) (iChanIdx + 1);

                            // A type of None, or one that is not selectable, disables the slot. A
                            // calibration reference keeps its enable state but gets instrument
                            // channel 0.
                            if (m_inputAnalogChannels[iChanIdx].DataType.Equals(DataTypes.None) ||
                                !m_inputAnalogChannels[iChanIdx].DataType.IsSelectable())
                                m_inputAnalogChannels[iChanIdx].Enabled = false;
                            else if (m_inputAnalogChannels[iChanIdx].DataType.Equals(DataTypes.CalibrationReference))
                                m_inputAnalogChannels[iChanIdx].InstrumentChannel = 0;

                            iChanIdx++;
                        }

                        #endregion

                        #region Create New Summation Object

                        // get the type of summation to use
                        var iSummationType = (Summation.SummationType) Eval.IIf(
                            PropertyManager.Get(
                                "summation_method_rolling",
                                true),
                            (short) Summation.SummationType.Rolling,
                            (short) Summation.SummationType.Block);

                        // the volume
                        double dSummationVolume = PropertyManager.Get(
                                                    "summation_volume",
                                                    1.0);

                        // the unit type that summation is measured in
                        int iSummationUnit = 14; // we want to default to this if no setting in Database
                        // The summation unit is a unit type ID from the summation_volume_unit
                        // property, falling back to 14 when none is stored. It is turned into a
                        // Units object through its type string.
                        iSummationUnit = PropertyManager.Get(
                                            "summation_volume_unit",
                                            iSummationUnit);
                        // The Summation object that follows is rebuilt on every GetDataTypes reply
                        // and sized by nPtclCount. Totals from an earlier configuration start over
                        // in the new object.
                        Units uSummationUnits = new Units(UnitServices.TypeIDToTypeString((UnitTypeID) iSummationUnit));

                        // create a new summation object now that we have the number of particle channels
                        m_SummationObj = new Summation(
                            iSummationType,
                            nPtclCount,
                            dSummationVolume,
                            uSummationUnits);

                        #endregion

                        break;
                    case LorledorStarModbusMsgCommandID.GetDataUnits:

                        #region Local Variables

                        // Sample-time units come from the two registers starting at 42003. When
                        // the string gives None, seconds are used.
                        iFirstPlcReadAddr = ModbusConvert.PlcAddressToZeroBasedAddress(42003);
                        string tempString = ExpressConvert.ShortsToStr(rawReg, iFirstPlcReadAddr, iFirstPlcReadAddr + 1);
                        m_inputSampleTime.Units = new Units(tempString);
                        if (m_inputSampleTime.Units.Equals(UnitTypes.None))
                            m_inputSampleTime.Units = UnitTypes.Seconds;

                        iChanIdx = 0;

                        // Analog units reuse the 30041 to 30071 pair positions, here within the
                        // units reply, and are assigned to every analog slot whether enabled or
                        // not.
                        iFirstPlcReadAddr = ModbusConvert.PlcAddressToZeroBasedAddress(30041);
                        iLastPlcReadAddr = ModbusConvert.PlcAddressToZeroBasedAddress(30071);

                        for (iFirstPlcRegisterAddr = iFirstPlcReadAddr; iFirstPlcRegisterAddr <= iLastPlcReadAddr;
                            iFirstPlcRegisterAddr += 2)
                        {
                            // get the channel unit assignment
                            tempString = ExpressConvert.ShortsToStr(rawReg, iFirstPlcRegisterAddr, iFirstPlcRegisterAddr + 1);

                            m_inputAnalogChannels[iChanIdx].Units = new Units(tempString);

                            iChanIdx++;
                        }

                        #endregion

                        break;
                } // end of switch
            }
            catch (Exception ex)
            {
                DiagnosticServices.Log(ex);
            }
        }

        /// <summary>
        /// Shared handler for three location steps, chosen by the sent command ID. The first reads
        /// the name count and the second reads name blocks until all names are held; both end by
        /// starting the record download at index 0. The third acknowledges each name written back
        /// by SendSyncLocationsCommands.
        /// </summary>
        private void OnResponseLocations(object sender, EventArgsDriverMsgResponse e)
        {
            if (e == null)
                return;

            if (e.Message == null)
                return;

            if (e.Message.CommandSent == null)
                return;

            if (((DriverMsg) e.Message.CommandSent).Tag == null)
                return;

            try
            {
                var sentTag = (DriverMsgTagDownload)((DriverMsg) e.Message.CommandSent).Tag;

                short[] rawReg;
                if (e.Message is DriverMsgResponseModbusReadRegs)
                    rawReg = ((DriverMsgResponseModbusReadRegs) e.Message).ReadRegisters;
                else
                    rawReg = null;

                switch ((LorledorStarModbusMsgCommandID) sentTag.CommandID)
                {
                    case LorledorStarModbusMsgCommandID.GetLocationNameCount:
                        // The count register is capped at 400 names for the halved layout and 200
                        // otherwise. A count of 0 or less skips name reading and goes straight to
                        // the records.
                        m_iLocationNameCount = rawReg[0];

                        if (m_bAreLocationNamesHalved)
                            m_iLocationNameCount = System.Math.Min(m_iLocationNameCount, 400);
                        else
                            m_iLocationNameCount = System.Math.Min(m_iLocationNameCount, 200);

                        if (m_iLocationNameCount > 0)
                        {
                            Log(false, false, Strings.LogDataDownloadDownloadingLocationNames);

                            int nReadAddress, nReadSize;
                            
                            nReadAddress = 40200;
                            // The first block starts at holding register 40200, and the name list
                            // is empty at this point. GetLocationNamesReadSize caps the block at
                            // 25 names, so 60 names give 100 registers now.
                            nReadSize = (GetLocationNamesReadSize(m_colLocationNames.Count, m_iLocationNameCount));
                
                            var cmdId = LorledorStarModbusMsgCommandID.GetLocationName;
                            var msg = new DriverMsgCommandModbusReadRegs(DriverID, null, (short) m_msgBuilder.DeviceAddress, nReadAddress, nReadSize);
                            QueueMessage(msg, Convert.ToInt32(cmdId), 0, MaxRetries, TimeoutMedium, m_delResponseLocations, null);
                        }
                        else
                        {
                            m_siRecordIndex = 0;
                            SendGetDataCommands();
                        }
                        break;
                    case LorledorStarModbusMsgCommandID.GetLocationName:
                        // Each name occupies four registers, or two in the halved layout. The
                        // reply is cut into that many names in order, so m_colLocationNames index
                        // n holds instrument location n+1. A 100-register reply gives 25 names, or
                        // 50 halved, and registers left over after the last full name are ignored.
                        int nNameRegisterLength = 4;
                        if (m_bAreLocationNamesHalved)
                            nNameRegisterLength /= 2;
                        int nLastIndex = (rawReg.Length/nNameRegisterLength) - 1;
                        for (int i = 0; i <= nLastIndex; i++)
                        {
                            int nStartIndex = (i*nNameRegisterLength);
                            m_colLocationNames.Add(ExpressConvert.ShortsToStr(rawReg, nStartIndex, nStartIndex + (nNameRegisterLength - 1)));
                        }

                        var gotLocCmd = (DriverMsgCommandModbusReadRegs) e.Message.CommandSent;
                        if (m_colLocationNames.Count < m_iLocationNameCount)
                        {
                            int nReadAddress, nReadSize;

                            // The next block starts right after the registers just received, so
                            // 40200 plus 100 gives 40300 for the second read. With 60 names, reads
                            // of 25, 25 and then 10 names (40 registers) complete the list.
                            // Reading stops once the list holds at least the capped count.
                            nReadAddress = gotLocCmd.DataAddress + rawReg.Length;
                            nReadSize = (GetLocationNamesReadSize(m_colLocationNames.Count, m_iLocationNameCount));

                            var cmdId = LorledorStarModbusMsgCommandID.GetLocationName;
                            var msg = new DriverMsgCommandModbusReadRegs(DriverID, null, (short) m_msgBuilder.DeviceAddress, nReadAddress, nReadSize);
                            QueueMessage(msg, Convert.ToInt32(cmdId), 0, MaxRetries, TimeoutMedium, m_delResponseLocations, null);
                        }
                        else
                        {
                            m_siRecordIndex = 0;
                            SendGetDataCommands();
                        }
                        break;
                    case LorledorStarModbusMsgCommandID.SetLocationName:
                        #region When All Sync Locations Sent And Confirmed

                        // Every sync write reply lands here. Only when m_qMessages holds no more
                        // messages is the sync treated as complete; it is then logged and followed
                        // by the clear-data command. If that command is refused or canceled, the
                        // download finishes at once.
                        if (m_qMessages.Count <= 0)
                        {
                            DortaTra.Database.Database.LogServices.Write(LogEntryType.InstrumentDownload,
                                Strings.LogDataDownloadInstrumentSyncComplete, false);

                            if(!SendClearDataCommand())
                            {
                                OnFinished();
                                Stop();
                            }
                        }

                        #endregion
                        break;
                }
                    // end of switch
            }
            catch (Exception ex)
            {
                DiagnosticServices.Log(ex);
            }
        }

        /// <summary>
        /// Only logs the 1-based number of the record about to be read, so index 0 logs 1. The
        /// reply's content is not used.
        /// </summary>
        private void OnResponseSetRecordIndex(object sender, EventArgsDriverMsgResponse e)
        {
            string sLog = string.Format(
                Strings.LogDataDownloadRecord,
                (m_siRecordIndex + 1).ToString());
            Log(false, false, sLog);
        }

        /// <summary>
        /// Saves one record, advances m_siRecordIndex and either queues the next index/data pair or
        /// wraps up. The result of SaveData is not checked, so a record it rejects still advances
        /// the index and is not requested again.
        /// </summary>
        private void OnResponseData(object sender, EventArgsDriverMsgResponse e)
        {
            if (e == null)
                return;

            if (e.Message == null)
                return;

            try
            {
                string sLog;
                short[] rawReg = ((DriverMsgResponseModbusReadRegs) e.Message).ReadRegisters;

                // The start of the download is logged once, on the first record, using the
                // instrument's name.
                if(m_siRecordIndex == 0 && m_cfgInstrument != null )
                {
                    sLog = Strings.LogDataDownloadStarted;
                    sLog = String.Format(sLog, m_cfgInstrument.Name);
                    DortaTra.Database.Database.LogServices.Write(LogEntryType.InstrumentDownload, sLog, false);
                }

                SaveData(rawReg);
                m_siRecordIndex++;

                UpdateDriverStatus();

                // Records are requested one at a time. With 20 records, indexes 0 to 19 are
                // fetched, and each pair is queued only after the previous reply is saved.
                if (m_siRecordIndex < m_siRecordCount)
                {
                    SendGetDataCommands();
                }
                else
                {
                    #region All Records Downloaded

                    // The summary is logged only if SaveData captured both the first and the last
                    // timestamps. The format uses the culture's short date with a 24-hour time.
                    if (!(DateTime.Equals(m_dtRecordTimeStampFirst, DateTime.MinValue)) &&
                        !(DateTime.Equals(m_dtRecordTimeStampLast, DateTime.MinValue)))
                    {
                        string sTimeFormatString = CultureInfo.CurrentCulture.DateTimeFormat.ShortDatePattern + " HH:mm:ss";
                        if (m_siRecordCount > 1)
                        {
                            sLog = Strings.LogDataDownloadRecordsFinished;
                            sLog = string.Format(sLog,
                                m_siRecordCount.ToString(),
                                m_dtRecordTimeStampFirst.ToString(sTimeFormatString),
                                m_dtRecordTimeStampLast.ToString(sTimeFormatString));
                        }
                        else
                        {
                            sLog = Strings.LogDataDownloadRecordFinished;
                            sLog = string.Format(sLog,
                                m_dtRecordTimeStampFirst.ToString(sTimeFormatString));
                        }
                        DortaTra.Database.Database.LogServices.Write(LogEntryType.InstrumentDownload, sLog, false);
                    }

                    bool bLocatioNamesSyncronized;
                    bLocatioNamesSyncronized = false;
                    // Names are written back only when the map supports location names (138 on),
                    // names were read, and SaveData chose at least one unknown location for
                    // syncing.
                    if ((m_msgBuilder.ModbusMapVersion >= 138) && (m_iLocationNameCount > 0) &&
                        (m_colSyncLocIndexes != null) && (m_colSyncLocIndexes.Count > 0))
                        bLocatioNamesSyncronized = true;

                    if (bLocatioNamesSyncronized)
                        SendSyncLocationsCommands();

                    // If sync writes were queued, the queue is not empty, and finishing is left to
                    // the SetLocationName branch of OnResponseLocations. Otherwise the clear-data
                    // command is tried. The download finishes here only if that command is refused
                    // or canceled; a sent command finishes in OnResponseClearData.
                    if (m_qMessages.Count <= 0 && 
                        !SendClearDataCommand())
                    {
                            OnFinished();
                            Stop();
                    }

                    #endregion
                }
            }
            catch (Exception ex)
            {
                DiagnosticServices.Log(ex);
            }
        }

        /// <summary>
        /// Runs when the instrument replies to the delete. It logs the cleared instrument by name
        /// when a configuration is known, then finishes and stops.
        /// </summary>
        private void OnResponseClearData(object sender, EventArgsDriverMsgResponse e)
        {
            if(m_cfgInstrument != null)
            {
                var sLog = Strings.LogDataDownloadClearedInstrumentData;
                sLog = string.Format(sLog,
                    m_cfgInstrument.Name);
                DortaTra.Database.Database.LogServices.Write(LogEntryType.InstrumentDownload, sLog, false);
            }

            OnFinished();
            Stop();
        }

        #endregion

        #region Driver State / Status Property

        /// <summary>
        /// Returns the integer percentage of records processed, so 5 of 20 done gives 500/20 = 25.
        /// A record count of zero or less returns 0 and avoids dividing by zero.
        /// </summary>
        public override int PercentDownloaded()
        {
            int nRecordCount = m_siRecordCount;
            if (nRecordCount <= 0)
                return 0;

            return Convert.ToInt32((m_siRecordIndex*100)/nRecordCount);
        }

        #endregion

        /// <summary>
        /// Modbus exception replies are sent through OnTimeout with the command that caused them,
        /// as a timeout would be, and reported as handled. Everything else goes to the base class.
        /// </summary>
        public override bool HandleMessage(DriverMsg msg)
        {
            if (msg == null)
                return false;

            if (msg is DriverMsgResponseModbusException)
            {
                var exceptionMsg = (DriverMsgResponseModbusException) msg;
                OnTimeout(new DriverMsgTimeout(msg.DriverID, msg.Tag, exceptionMsg.CommandSent));
                return true;
            }

            return base.HandleMessage(msg);
        }

        #region Data Message Transactions

        /// <summary>
        /// Marks the driver running and queues the configuration sequence. The enables read comes
        /// before the types read because GetDataTypes relies on the Enabled flags it sets; the
        /// units read follows. Maps before 138 have no location names, so the record download is
        /// queued right away. Otherwise the name-count reply leads to it.
        /// </summary>
        private void SendInitCommands()
        {
            if (m_msgBuilder == null)
                return;

            UpdateDriverState(DriverState.Running);

            var cmdIDStop = LorledorStarModbusMsgCommandID.InstrumentStop;
            // No handler is given for the stop command, so its reply is not examined.
            QueueMessage(m_msgBuilder.BuildMessage(cmdIDStop), Convert.ToInt32(cmdIDStop), 0, MaxRetries, TimeoutMedium, null, null);

            var cmdIDGetEnables = LorledorStarModbusMsgCommandID.GetDataEnables;
            QueueMessage(m_msgBuilder.BuildMessage(cmdIDGetEnables), Convert.ToInt32(cmdIDGetEnables), TimeoutSmall, MaxRetries, TimeoutSmall, m_delResponseDataConfig, null);

            var cmdIDGetTypes = LorledorStarModbusMsgCommandID.GetDataTypes;
            QueueMessage(m_msgBuilder.BuildMessage(cmdIDGetTypes), Convert.ToInt32(cmdIDGetTypes), 0, MaxRetries, TimeoutSmall, m_delResponseDataConfig, null);

            var cmdIDGetUnits = LorledorStarModbusMsgCommandID.GetDataUnits;
            QueueMessage(m_msgBuilder.BuildMessage(cmdIDGetUnits), Convert.ToInt32(cmdIDGetUnits), 0, MaxRetries, TimeoutSmall, m_delResponseDataConfig, null);

            m_iLocationNameCount = 0;
            if (m_msgBuilder.ModbusMapVersion >= 138)
            {
                var cmdId = LorledorStarModbusMsgCommandID.GetLocationNameCount;
                QueueMessage(m_msgBuilder.BuildMessage(cmdId), Convert.ToInt32(cmdId), 0, MaxRetries, TimeoutSmall, m_delResponseLocations, null);
            }
            else
            {
                m_siRecordIndex = 0;
                SendGetDataCommands();
            }
        }
        /// <summary>
        /// Queues the two-step read for m_siRecordIndex. SetDataIndex selects the record, then
        /// GetData fetches it and hands the registers to OnResponseData. A negative index is raised
        /// to 0 first.
        /// </summary>
        private void SendGetDataCommands()
        {
            if (m_msgBuilder == null)
                return;

            if (m_siRecordIndex < 0)
                m_siRecordIndex = 0;

            var cmdIdSetIndex = LorledorStarModbusMsgCommandID.SetDataIndex;
            QueueMessage(m_msgBuilder.BuildMessage(cmdIdSetIndex, m_siRecordIndex), Convert.ToInt32(cmdIdSetIndex), 0, MaxRetries, TimeoutMedium, m_delResponseSetRecordIndex, null);

            var cmdIdGetData = LorledorStarModbusMsgCommandID.GetData;
            QueueMessage(m_msgBuilder.BuildMessage(cmdIdGetData), Convert.ToInt32(cmdIdGetData), 0, MaxRetries, TimeoutMedium, m_delResponseData, null);
        }

        /// <summary>
        /// Writes each location name chosen for syncing back to the instrument, one register write
        /// per name register. SaveData has already replaced those entries of m_colLocationNames
        /// with the short name of the chosen location. Indexes outside the list and names longer
        /// than the slot holds are skipped.
        /// </summary>
        private void SendSyncLocationsCommands()
        {
            if (m_colSyncLocIndexes == null || m_colLocationNames == null || m_msgBuilder == null || m_cfgInstrument == null)
                return;

            string sLog = Strings.LogDataDownloadInstrumentSyncingLocations;
            sLog = string.Format(sLog, m_cfgInstrument.Name);
            DortaTra.Database.Database.LogServices.Write(LogEntryType.InstrumentDownload, sLog, false);
            
            // Two characters fit in each register, so a slot holds 8 characters, or 4 in the
            // halved layout.
            byte bNameRegisterLength = 4;
            if (m_bAreLocationNamesHalved)
                bNameRegisterLength = Convert.ToByte(bNameRegisterLength/2);

            var cmdId = LorledorStarModbusMsgCommandID.SetLocationName;
            foreach (int locIdx in m_colSyncLocIndexes)
            {
                if (locIdx >= 0 && locIdx < m_colLocationNames.Count)
                {
                    sLog = (string)m_colLocationNames[locIdx];
                    if (sLog.Length <= (bNameRegisterLength*2))
                    {
                        for (int i = 0; i <= bNameRegisterLength - 1; i++)
                        {
                            // Characters i*2 and i*2+1 of the name become one register value.
                            short siValue = ExpressConvert.StrToShorts(sLog, i*2, (i*2)+1)[0];

                            // Solair APC and Particle units with firmware 250 on map version 138
                            // expect the bytes of each register swapped.
                            if ( "APC" == m_sProductName.ToUpper() || "PARTICLE" == m_sProductName.ToUpper())
                            {
                                if ( m_cfgInstrument.Model.ToLower().IndexOf("solair") >= 0
                                     && 250  == m_siFirmwareVersion
                                     && 138 == m_msgBuilder.ModbusMapVersion
                                )
                                {
                                    siValue = ExpressConvert.SwapBytes(siValue);
                                }
                            }

                            // The target register is 40200 plus the location's slot offset. With
                            // four registers per name, location index 3 writes registers 40212 to
                            // 40215.
                            int iReadAddr = 40200 + (i + (locIdx*bNameRegisterLength));
                            DriverMsgCommandModbusWriteReg msg = new DriverMsgCommandModbusWriteReg(DriverID, null, (short) m_msgBuilder.DeviceAddress, iReadAddr, siValue);
                            // Each write's reply goes to OnResponseLocations, which sends the
                            // clear-data command once the queue is empty.
                            QueueMessage(msg, Convert.ToInt32(cmdId), 0, MaxRetries, TimeoutSmall, m_delResponseLocations, null);
                        }
                    }
                }
            }
        }

        /// <summary>
        /// Raises a cancelable event before deleting the instrument's records. It returns false
        /// when the builder is missing or a listener cancels, and callers then finish the download
        /// themselves. True means DeleteData was queued and OnResponseClearData will finish it.
        /// </summary>
        private bool SendClearDataCommand()
        {
            if (m_msgBuilder == null)
                return false;

            // notify that we are about to send clear data command
            CancelEventArgs args = new CancelEventArgs();
            RaiseClearingInstrumentDataEvent(args);

            if (args.Cancel)
                return false;

            var cmdId = LorledorStarModbusMsgCommandID.DeleteData;
            QueueMessage(m_msgBuilder.BuildMessage(cmdId), Convert.ToInt32(cmdId), 0, MaxRetries, TimeoutMedium, m_delResponseClearData, null);
            return true;
        }

        #endregion

        /// <summary>
        /// Turns one record's register block into data points: timestamp, status and location
        /// first, then sample time and volume, then the particle channels with their derived
        /// values, then the analog channels. It returns true for records it deliberately skips,
        /// such as blank or unresolved locations or timestamps already stored. It returns false for
        /// a bad location index, an unknown location ID, missing state or an exception. Its changes
        /// to m_colLocationNames and m_colSyncLocIndexes feed SendSyncLocationsCommands.
        /// </summary>
        private bool SaveData(short[] arrDataRegs)
        {
            #region Local Variables

            DateTime dtToken;
            int iPLCAddress, nModTypeCode, iDataTemp, nTemp;
            int nSummationCount = 0;
            ushort usLocationLORLEDORStarFlags;
            byte bStatus;
            ConfigLocation tempConfigLocation;
            Status statusToken;
            string sLocationToken;
            bool bLocationFound;

            #endregion

            #region Input Validation

            if (arrDataRegs == null || m_cfgInstrument == null || m_colLocationNames == null || m_colSyncLocIndexes == null)
                return false;

            #endregion

            try
            {
                #region Token

                // The timestamp is the 32-bit value in 30001 and 30002, and the location number
                // the 32-bit value in 30005 and 30006.
                iPLCAddress = ModbusConvert.PlcAddressToZeroBasedAddress(30001);
                int nLswVal = ExpressConvert.ShortsToInt(arrDataRegs[iPLCAddress], arrDataRegs[iPLCAddress + 1]);
                dtToken = ExpressConvert.IntToDateTime(nLswVal);

                // The byte cast keeps only the low 8 bits of the register after 30007.
                iPLCAddress = ModbusConvert.PlcAddressToZeroBasedAddress(30007);
                bStatus = (byte) arrDataRegs[iPLCAddress + 1];

                iPLCAddress = ModbusConvert.PlcAddressToZeroBasedAddress(30005);
                iDataTemp = ExpressConvert.ShortsToInt(arrDataRegs[iPLCAddress], arrDataRegs[iPLCAddress + 1]);

                // The first and last timestamps are kept only for the summary logged after the
                // final record.
                if (m_siRecordIndex == 0)
                    m_dtRecordTimeStampFirst = dtToken;
                if ((m_siRecordIndex + 1) == m_siRecordCount)
                    m_dtRecordTimeStampLast = dtToken;

                #endregion

                #region Locations

                // With names loaded, the record's location number is 1-based, so a value of 3
                // picks m_colLocationNames[2]. Without names, the raw value is used directly as
                // the location ID further down.
                if (m_colLocationNames.Count > 0)
                {
                    iDataTemp -= 1;
                    if (iDataTemp >= 0 && iDataTemp < m_colLocationNames.Count)
                        sLocationToken = (string)m_colLocationNames[iDataTemp];
                    else
                        return false;

                    // Blank names include the ones blanked below for unresolved locations, so
                    // later records for those locations are skipped at once.
                    if (sLocationToken.Length <= 0)
                        return true; // ignore it, it's just a blank location

                    bLocationFound = false;
                    // Matches the first configured location whose short name equals the
                    // instrument's name exactly, and switches iDataTemp from the name index to
                    // that location's ID.
                    foreach (ConfigLocation cfgLoc in LocationServices.Items)
                    {
                        if (cfgLoc != null && cfgLoc.NameShort.Equals(sLocationToken))
                        {
                            iDataTemp = cfgLoc.ID;
                            bLocationFound = true;
                            break;
                        }
                    }

                    if (!bLocationFound)
                    {
                        // The event receives the name and the 1-based number. If a listener
                        // enables syncing, the index is queued for write-back and the list entry
                        // is replaced by the chosen location's short name, or empty if that ID is
                        // unknown. Later records at this index then either match by name above or
                        // are skipped as blank, without raising the event again.
                        EventArgsDownloadLocationUnknown args = new EventArgsDownloadLocationUnknown(sLocationToken, iDataTemp + 1);
                        RaiseDownloadedUnkownLocationEvent(args);
                        if ((args.SyncLocationEnabled))
                        {
                            if (m_colSyncLocIndexes != null)
                                m_colSyncLocIndexes.Add(iDataTemp);
                            tempConfigLocation = LocationServices.Items[args.SyncToLocationId];
                            if (tempConfigLocation == null)
                                sLocationToken = string.Empty;
                            else
                                sLocationToken = tempConfigLocation.NameShort;
                            m_colLocationNames[iDataTemp] = sLocationToken;
                            iDataTemp = args.SyncToLocationId;
                        }
                        else
                        {
                            // Without syncing, the entry is blanked, so later records at this
                            // index stop at the blank-name check.
                            m_colLocationNames[iDataTemp] = string.Empty;
                            return true; // ignore it, it's just a location that can not be resolved
                        }
                    }
                }

                #endregion

                #region Write Status

                // Bits 0x10 and 0x20 of the status byte are cleared before the Status object is
                // built.
                bStatus &= 0xEF;
                bStatus &= 0xDF;

                statusToken = new Status(bStatus);
                // The instrument's last-download time is stamped and saved once, on the first
                // record.
                if (m_siRecordIndex <= 0)
                {
                    m_cfgInstrument.LastDownload = DateTime.Now;
                    InstrumentServices.Update(m_cfgInstrument.InstrumentID);
                }

                #endregion

                // iDataTemp is now a location ID, and a record whose ID has no configured location
                // is rejected.
                tempConfigLocation = LocationServices.Items[iDataTemp];
                if (tempConfigLocation == null)
                    return false;

                // When the location changes between records, the data sets written for the
                // previous location are closed with a Stopped status at the previous record's
                // timestamp. This works because m_dtLastDownloadedTimeStamp is updated only after
                // this check.
                if (m_dataSetWriter.DataSetsLastWrittenTo.Count > 0 && m_dataSetWriter.LocationID != iDataTemp)
                {
                    var defer = new DataSetWriter();
                    foreach (CurrentData data in m_dataSetWriter.DataSetsLastWrittenTo)
                    {
                        defer.CopySettingsFrom(data);
                        defer.WriteStatus(DataCollectionState.Stopped, m_dtLastDownloadedTimeStamp);
                    }
                    m_dataSetWriter.DataSetsLastWrittenTo.Clear();
                }
                m_dtLastDownloadedTimeStamp = dtToken;

                // These are the common writer settings for this record. LocationID is set again
                // after every CopySettingsTo call below.
                m_dataSetWriter.DataCollectionType = DataCollectionTypes.Downloaded;
                m_dataSetWriter.InstrumentID = m_cfgInstrument.InstrumentID;
                m_dataSetWriter.LocationID = iDataTemp;
                m_dataSetWriter.InstrumentChannel = 0;
                m_dataSetWriter.AggregateType = AggregateFunctionTypes.None;
                m_dataSetWriter.VirtualFlag = false;

                #region Sample Time

                iPLCAddress = ModbusConvert.PlcAddressToZeroBasedAddress(30003);
                int nModVarSize = 2;
                
                // make the index match to the array of 16 bit registers
                nModTypeCode = (iPLCAddress/nModVarSize);
                // nModTypeCode*2 rounds the register index down to an even value, so an even index
                // is unchanged and an odd one drops by one.
                nTemp = ExpressConvert.ShortsToInt(arrDataRegs[(nModTypeCode*2)], arrDataRegs[(nModTypeCode*2) + 1]);

                // Before writing, a sample-time point already stored at this timestamp ends the
                // record with true, so a record that was saved before is not written again.
                m_dataSetWriter.DataType = DataTypes.SampleTime;
                m_dataSetWriter.Units = m_inputSampleTime.Units;
                
                // check if we already did that
                if (m_dataSetWriter.HasDataPoint(dtToken))
                    return true; // already saved this one

                m_dataSetWriter.WriteDataPoint(new DataPoint(nTemp, dtToken, statusToken));

                #endregion

                double flFlowRate = 0.0d;
                // Sample volume is written only when the configured flow rate is positive. It is
                // sample time in minutes times flow rate in cubic feet per minute, so a 60-second
                // sample at 1.0 CFM gives 1.0 cubic foot. For LPC the result is scaled by
                // ViewVolume/100, so a view volume of 50 halves it. When no volume is written,
                // flFlowRate stays 0 and the normalized channels below get a Suspended status
                // instead of values.
                if (m_cfgInstrument.FlowRate > float.Epsilon)
                {
                    double flLiquidFlowRate;

                    double minutes = UnitServices.Convert(nTemp, m_inputSampleTime.Units, UnitTypes.Minutes);

                    flFlowRate = minutes * UnitServices.Convert(m_cfgInstrument.FlowRate, m_cfgInstrument.FlowRateUnits, UnitTypes.CubicFeetPerMinute);
                    if (m_sProductName.Equals("LPC"))
                    {
                        flLiquidFlowRate = flFlowRate * (m_cfgInstrument.ViewVolume / 100.0d);
                        flFlowRate = flLiquidFlowRate;
                    }

                    m_inputSampleVolume.CopySettingsTo(m_dataSetWriter);
                    m_dataSetWriter.LocationID = iDataTemp;
                    m_dataSetWriter.WriteDataPoint(new DataPoint(flFlowRate, dtToken, statusToken));
                }

                // The per-record enable mask has one bit per particle slot, starting at bit 0.
                // From map 138 on it is read from register 30074; otherwise 0xFFFF keeps every
                // slot on.
                usLocationLORLEDORStarFlags = 0xFFFF;

                // Assume all channels are enabled, unless instructed by the device.
                if ( m_msgBuilder.ModbusMapVersion >= 138 )
                {
                    iPLCAddress = ModbusConvert.PlcAddressToZeroBasedAddress(30074);
                    usLocationLORLEDORStarFlags = (ushort)arrDataRegs[iPLCAddress];
                }

                // Summation settings are re-read from the properties for every record, so changes
                // made during a download apply to the following records.
                if (m_SummationObj != null)
                {
                    m_SummationObj.SumType = PropertyManager.Get(
                                                "summation_method_rolling",
                                                true)
                        ? Summation.SummationType.Rolling
                        : Summation.SummationType.Block;
                    m_SummationObj.VolumeToCheck = PropertyManager.Get(
                                                    "summation_volume",
                                                    1.0);
                    // the unit type that summation is measured in
                    int iSummationUnit = PropertyManager.Get(
                                            "summation_volume_unit",
                                            14); // we want to default this to this if no setting in Database
                    m_SummationObj.VolumeToCheckUnit = new Units(UnitServices.TypeIDToTypeString((UnitTypeID) iSummationUnit));
                }

                #region Parse the Particle Data Regs

                // have to initialize this here in case config changed
                int iLastPtclChannel = -1;
                // iLastPtclChannel holds the previous written cumulative count, not a channel
                // index, and -1 means none yet. iLastCurDifChannel holds that count's slot.
                int iLastCurDifChannel = -1;
                bool bChannelEnable;

                int iChannelId = 0;

                iPLCAddress = ModbusConvert.PlcAddressToZeroBasedAddress(30009);
                int iLastPLCAddress = ModbusConvert.PlcAddressToZeroBasedAddress(30039);

                for (; iPLCAddress <= iLastPLCAddress; iPLCAddress += 2)
                {
                    //get the channel enable flag
                    bChannelEnable = (usLocationLORLEDORStarFlags & 1) == 1;

                    // The mask shifts one bit per slot, so slot n uses bit n. The shift happens
                    // even for slots disabled in the configuration.
                    usLocationLORLEDORStarFlags = (UInt16) ExpressConvert.ShiftRightInt((int) usLocationLORLEDORStarFlags, 1);

                    if (m_inputCumulativeParticleChannels[iChannelId].Enabled)
                    {
                        m_inputCumulativeParticleChannels[iChannelId].CopySettingsTo(m_dataSetWriter);
                        m_dataSetWriter.LocationID = iDataTemp;

                        // Each available cumulative count is written, then paired with the
                        // previous one. The previous slot's differential is the previous count
                        // minus this count. Counts of 1000, 400 and 50 give differentials of 600
                        // and 350 here, and 50 for the last slot after the loop.
                        if (bChannelEnable)
                        {
                            nTemp = ExpressConvert.ShortsToInt(arrDataRegs[iPLCAddress], arrDataRegs[iPLCAddress + 1]);
                            m_dataSetWriter.WriteDataPoint(new DataPoint(nTemp, dtToken, statusToken));
                            
                            // do differential
                            if (iLastPtclChannel > -1)
                            {
                                m_inputDifferentialParticleChannels[iLastCurDifChannel].CopySettingsTo(m_dataSetWriter);
                                m_dataSetWriter.LocationID = iDataTemp;
                                m_dataSetWriter.WriteDataPoint(new DataPoint((iLastPtclChannel - nTemp), dtToken, statusToken));

                                // save the cur value to check a bit later to create a dif
                                iLastPtclChannel = nTemp;
                                iLastCurDifChannel = iChannelId;
                            }
                            else
                            {
                                // save the cur value to check a bit later to create a dif
                                iLastPtclChannel = nTemp;
                                iLastCurDifChannel = iChannelId;
                            }

                            // add total if we have one to add
                            if (m_SummationObj != null)
                            {
                                // Summation.Add receives the slot, count, volume and timestamp.
                                // When it returns true, the value it places in nSummationCount is
                                // written to the slot's summation channel and the counter is
                                // reset.
                                if (m_SummationObj.Add(iChannelId, nTemp, flFlowRate, dtToken, ref nSummationCount))
                                {
                                    m_inputSummationParticleChannels[iChannelId].CopySettingsTo(m_dataSetWriter);
                                    m_dataSetWriter.LocationID = iDataTemp;
                                    m_dataSetWriter.WriteDataPoint(new DataPoint(nSummationCount, dtToken, statusToken));
                                    nSummationCount = 0;
                                }
                            }
                        }
                        else
                        {
                            // An unavailable slot writes a Suspended sensor-failure status and a
                            // zero count, and it is left out of the differential chain. Its
                            // neighbors are then differenced against each other.
                            nTemp = 0;
                            m_dataSetWriter.WriteStatus(DataCollectionState.Suspended,
                                Strings.DataCollectionErrorSensorFailure, dtToken);
                        }
                        
                        m_inputCumulativeNormalizedParticleChannels[iChannelId].CopySettingsTo(m_dataSetWriter);
                        m_dataSetWriter.LocationID = iDataTemp;
                        // Normalized concentration is count divided by sample volume, so 3531
                        // counts in 1.0 cubic foot gives 3531 per cubic foot. For products other
                        // than LPC, that value is converted from the writer's units, copied just
                        // before from the normalized channel, to particles per cubic meter. It is
                        // then multiplied by the slot's particle mass from GetDataTypes to give
                        // the mass-concentration point.
                        if (bChannelEnable && (flFlowRate > Double.Epsilon))
                        {
                            double _flFlowRate = (nTemp / flFlowRate);
                            m_dataSetWriter.WriteDataPoint(new DataPoint(_flFlowRate, dtToken, statusToken));
                            if (!m_sProductName.Equals("LPC"))
                            {
                                double dblConcentration = UnitServices.Convert(_flFlowRate,
                                    m_dataSetWriter.Units,
                                    UnitTypes.ParticlesPerCubicMeter);
                                double dblIAQMassConc = (m_ParticleMass[iChannelId] *
                                                  dblConcentration);
                                m_inputIAQMassConcentrationChannels[iChannelId].CopySettingsTo(m_dataSetWriter);
                                m_dataSetWriter.LocationID = iDataTemp;
                                m_dataSetWriter.WriteDataPoint(new DataPoint(dblIAQMassConc, dtToken, statusToken));
                            }
                        }
                        else
                        {
                            m_dataSetWriter.WriteStatus(DataCollectionState.Suspended,
                                Strings.DataCollectionErrorSensorFailure, dtToken);
                        }
                    }

                    iChannelId++;
                }

                // The last slot with a count has no following slot, so its differential equals its
                // own cumulative count.
                if (iLastPtclChannel > -1)
                {
                    m_inputDifferentialParticleChannels[iLastCurDifChannel].CopySettingsTo(m_dataSetWriter);
                    m_dataSetWriter.LocationID = iDataTemp;
                    m_dataSetWriter.WriteDataPoint(new DataPoint(iLastPtclChannel, dtToken, statusToken));
                }

                #endregion
                // The analog enable mask is built the same way as the particle one, but from
                // register 30073.
                usLocationLORLEDORStarFlags = 0xFFFF;

                // Assume all channels are enabled, unless instructed by the device.
                if ( m_msgBuilder.ModbusMapVersion >= 138 )
                {
                    iPLCAddress = ModbusConvert.PlcAddressToZeroBasedAddress(30073);
                    usLocationLORLEDORStarFlags = (ushort)arrDataRegs[iPLCAddress];
                }

                iChannelId = 0;

                iPLCAddress = ModbusConvert.PlcAddressToZeroBasedAddress(30041);
                iLastPLCAddress = ModbusConvert.PlcAddressToZeroBasedAddress(30071);

                #region Read Analog Data Regs

                for (; iPLCAddress <= iLastPLCAddress; iPLCAddress += 2)
                {
                    //get the channel enable flag
                    bChannelEnable = (usLocationLORLEDORStarFlags & 1) == 1;

                    usLocationLORLEDORStarFlags = (UInt16) ExpressConvert.ShiftRightInt((int) usLocationLORLEDORStarFlags, 1);

                    if (m_inputAnalogChannels[iChannelId].Enabled)
                    {
                        m_inputAnalogChannels[iChannelId].CopySettingsTo(m_dataSetWriter);
                        m_dataSetWriter.LocationID = iDataTemp;

                        if (bChannelEnable)
                        {
                            // The two registers form a 32-bit value whose words are swapped before
                            // IntToFloat turns it into the analog reading.
                            nTemp = ExpressConvert.ShortsToInt(arrDataRegs[iPLCAddress], arrDataRegs[iPLCAddress + 1]);
                            nTemp = ExpressConvert.SwapWords(nTemp);
                            double dAnalogValue = ExpressConvert.IntToFloat(nTemp);
                            m_dataSetWriter.WriteDataPoint(new DataPoint(dAnalogValue, dtToken, statusToken));
                        }
                        else
                        {
                            // An unavailable analog slot gets a Suspended sensor-failure status
                            // instead of a value.
                            m_dataSetWriter.WriteStatus(DataCollectionState.Suspended,
                                Strings.DataCollectionErrorSensorFailure, dtToken);
                        }
                    }
                    iChannelId++;
                }

                #endregion
            }
            catch (Exception ex)
            {
                // Any exception is logged and the record is reported as not saved.
                DiagnosticServices.Log(ex);
                return false;
            }

            return true;
        }

        /// <summary>
        /// Gives the register count for the next name read: up to MaxLocationNamesPerRead names, or
        /// only the remainder when fewer are left, at four registers each. With 60 names and 50
        /// already read, it returns (60-50)*4 = 40.
        /// </summary>
        private int GetLocationNamesReadSize(int iLocationsRead, int iMaxLocationNames)
        {
            int nLocations = MaxLocationNamesPerRead;
            if (iLocationsRead + MaxLocationNamesPerRead > iMaxLocationNames)
                nLocations = (iMaxLocationNames - iLocationsRead);

            return (nLocations*4);
        }

        /// <summary>
        /// These are the reply timeouts passed to QueueMessage. Configuration reads and sync writes
        /// use the small one; stop, record, name and delete requests use the medium one.
        /// </summary>
        private const int TimeoutSmall = 500;
        private const int TimeoutMedium = 1000;
        private const int TimeoutLarge = 2000;
        private const int MaxRetries = 3;
        /// <summary>
        /// Caps one name read at 25 names, which is 100 registers.
        /// </summary>
        private const int MaxLocationNamesPerRead = 25;
        /// <summary>
        /// Index i in every per-slot array refers to the same register pair, so the five particle
        /// arrays must stay the same length and in step.
        /// </summary>
        private readonly InstrumentDataInputSettings[] m_inputCumulativeParticleChannels = new InstrumentDataInputSettings[16];
        private readonly InstrumentDataInputSettings[] m_inputCumulativeNormalizedParticleChannels = new InstrumentDataInputSettings[16];
        protected readonly InstrumentDataInputSettings[] m_inputDifferentialParticleChannels = new InstrumentDataInputSettings[16];
        protected readonly InstrumentDataInputSettings[] m_inputIAQMassConcentrationChannels = new InstrumentDataInputSettings[16];
        protected readonly InstrumentDataInputSettings[] m_inputSummationParticleChannels = new InstrumentDataInputSettings[16];
        /// <summary>
        /// Analog slot i maps to the register pair starting at 30041 + 2*i in the data, type and
        /// unit replies.
        /// </summary>
        private readonly InstrumentDataInputSettings[] m_inputAnalogChannels = new InstrumentDataInputSettings[16];
        /// <summary>
        /// Holds a mass factor per particle slot, set in GetDataTypes for non-LPC particle slots
        /// and multiplied by concentration in SaveData.
        /// </summary>
        private readonly double[] m_ParticleMass = new double[16]; 
        private LorledorStarModbusMsgBuilder m_msgBuilder;
        private DataSetWriter m_dataSetWriter;
        private ConfigInstrument m_cfgInstrument;
        private short m_siFirmwareVersion;
        /// <summary>
        /// The trimmed product name from the device-info reply; an exact "LPC" match switches the
        /// liquid types and the view-volume scaling.
        /// </summary>
        private string m_sProductName;
        private InstrumentDataInputSettings m_inputSampleTime;
        private InstrumentDataInputSettings m_inputSampleVolume;
        /// <summary>
        /// True when names use two registers each instead of four; set only from map 148 on.
        /// </summary>
        private bool m_bAreLocationNamesHalved;
        private int m_iLocationNameCount;
        /// <summary>
        /// Instrument location names in order, where index = location number minus one. SaveData
        /// replaces or blanks entries as locations are resolved.
        /// </summary>
        private ArrayList m_colLocationNames;
        /// <summary>
        /// Zero-based name indexes whose names SendSyncLocationsCommands writes back after the
        /// download.
        /// </summary>
        private ArrayList m_colSyncLocIndexes;
        /// <summary>
        /// The record count from device-info register 40024; with m_siRecordIndex it bounds the
        /// download and feeds PercentDownloaded.
        /// </summary>
        private short m_siRecordCount;
        private short m_siRecordIndex;
        /// <summary>
        /// Timestamp of the last saved record, used when closing out data sets on a location change
        /// and in Stop.
        /// </summary>
        private DateTime m_dtLastDownloadedTimeStamp;
        private DateTime m_dtRecordTimeStampFirst;
        private DateTime m_dtRecordTimeStampLast;
        /// <summary>
        /// Rebuilt by each GetDataTypes reply; SaveData refreshes its settings per record and feeds
        /// it every available particle count.
        /// </summary>
        protected Summation m_SummationObj;
        private readonly ResponseHandler m_delResponseDeviceInfo;
        private readonly ResponseHandler m_delResponseDataConfig;
        private readonly ResponseHandler m_delResponseLocations;
        private readonly ResponseHandler m_delResponseSetRecordIndex;
        private readonly ResponseHandler m_delResponseData;
        private readonly ResponseHandler m_delResponseClearData;
    }
}
