/*
 * Drives a four-input Modbus multiplexer as a real-time driver by chaining queued requests, where
 * each request's reply or timeout handler queues the next step. Start reads per-channel sensor and
 * location settings and asks for device info. That reply checks the model is MUX, stores the
 * serial number and map version, registers the instrument and queues the enable read, save and
 * location write. The save reply marks the driver running and starts a loop in which each matching
 * serial-number reply queues a data read plus the next serial-number read one sample period later.
 * Data replies are scaled and written as points or failure statuses. The map version read at
 * identification decides how enables are read, and whether the four relays follow state statuses
 * and are switched off on stop.
 */
using Instrumentation.Devices;
using Instrumentation.Protocols.Lorledor;
using Instrumentation.Protocols.Modbus;
using Bribelio.Core.Collections;
using DortaTra.Core;
using DortaTra.Database;
using DortaTra.Database.DataSets;
using DortaTra.Database.Instrumentation.Devices;
using DortaTra.Database.Statuses;
using DortaTra.DataStructures;
using DortaTra.DataStructures.DataSets;
using DortaTra.DataStructures.Instrumentation.Devices;
using DortaTra.DataStructures.Instrumentation.Drivers;
using DortaTra.DataStructures.Statuses;
using Logging;
using System;
using System.Collections.Generic;

namespace Instrumentation.Drivers.Lorledor
{
    /// <summary>
    /// Per-channel state lives in two parallel arrays indexed by channel number minus one. One is
    /// m_arrSensorInfos, filled here from configuration; the other is the inherited
    /// m_inputAnalogChannels, whose Enabled flags come from the instrument's reply.
    /// </summary>
    public class DriverRtLorledorMiniMultiplexer : DortaTra.Instrumentation.Drivers.DriverRtModbus
    {
        #region Constants

        /// <summary>
        /// Sample period in seconds. The running handlers parse it with int.Parse, fall back to
        /// ParamSampleTimeDefault when it is zero or negative, and multiply by 1000 to get the
        /// message delay in milliseconds. Text that int.Parse cannot read throws inside the
        /// handler's try block, where it is logged.
        /// </summary>
        public const string ParamSampleTimeKey = "sample_time";
        public const int ParamSampleTimeDefault = 60;
        public const int ParamSampleTimeMin = 30;
        public const int ParamSampleTimeMax = 86399;

        /// <summary>
        /// Format keys take the one-based channel number padded to two digits, so channel 3 reads
        /// analog_03_device. The value is empty, ParamAnalogDeviceTypeNone,
        /// ParamAnalogDeviceTypeCustom, or a type name passed to AnalogSensors.GetByType.
        /// </summary>
        public const string ParamAnalogDeviceFormatKey = "analog_{0:00}_device";
        public const string ParamAnalogDeviceTypeNone = "-None-";
        public const string ParamAnalogDeviceTypeCustom = "-Custom-";

        /// <summary>
        /// An empty value or "0" makes the channel use the number in its
        /// ParamAnalogLocationFormatKey parameter; any other text keeps the contact's location.
        /// </summary>
        public const string ParamAnalogRecordAtInstrumentLocationFormatKey = "analog_{0:00}_record_at_instrument_location";
        public const bool ParamAnalogRecordAtInstrumentLocationDefault = true;

        public const string ParamAnalogLocationFormatKey = "analog_{0:00}_location";
        /// <summary>
        /// Read only for Custom channels, together with the min, max and units keys, to build the
        /// output side of the sensor description.
        /// </summary>
        public const string ParamAnalogDataTypeFormatKey = "analog_{0:00}_data_type";
        public const string ParamAnalogDataMinFormatKey = "analog_{0:00}_data_min";
        public const double ParamAnalogDataMinDefault = 0;
        public const string ParamAnalogDataMaxFormatKey = "analog_{0:00}_data_max";
        public const double ParamAnalogDataMaxDefault = 100;
        public const string ParamAnalogDataUnitsFormatKey = "analog_{0:00}_data_units";

        /// <summary>
        /// The value is text for StatusKey.TryParse; OnUpdateStatus turns the relay on when the
        /// matching state status is active and off otherwise.
        /// </summary>
        public const string ParamRelayStatusFormatKey = "relay_{0:00}_status";
        public const string ParamRelayStatusTypeNone = "-None-";

        /// <summary>
        /// Display names taken from the string resources, distinct from the fixed parameter values
        /// that Start compares against.
        /// </summary>
        public static readonly string ParamAnalogDeviceNameNone = Strings.DriverAnalogDeviceTypeNone;
        public static readonly string ParamAnalogDeviceNameCustom = Strings.DriverAnalogDeviceTypeCustom;

        #endregion

        #region Fields

        /// <summary>
        /// Sensor description per channel. Start fills the first four slots; a null slot means no
        /// sensor, so OnResponseData and InitDataStatuses skip that channel.
        /// </summary>
        private AnalogSensorInfo[] m_arrSensorInfos = new AnalogSensorInfo[16];

        #endregion

        #region Constructors

        /// <summary>
        /// Binds the handler fields before anything is queued, because every QueueMessage call in
        /// this class passes one of these delegates or null.
        /// </summary>
        public DriverRtLorledorMiniMultiplexer()
            : base()
        {
            // One handler per phase: init reads channel enables, running drives the save and
            // serial-number poll loop, stopping finishes a shutdown, device info identifies the
            // unit, and data records samples.
            m_delResponseInit = new ResponseHandler(OnResponseInit);
            m_delResponseRunning = new ResponseHandler(OnResponseRunning);
            m_delResponseStopping = new ResponseHandler(OnResponseStopping);
            m_delResponseDeviceInfo = new ResponseHandler(OnResponseDeviceInfo);
            m_delResponseData = new ResponseHandler(OnResponseData);

            // The restart handler is the timeout for every start-up and polling command; the stop
            // handler is used only for the relay-off commands in Stop.
            m_delTimeoutRestart = new TimeoutHandler(OnTimeoutRestart);
            m_delTimeoutStop = new TimeoutHandler(OnTimeoutStop);
        }

        #endregion

        #region Driver Members

        /// <summary>
        /// Rebuilds per-channel sensor and input settings from the driver parameters and queues the
        /// first GetDeviceInfo request. Returns false without queuing if the contact or message
        /// builder is missing or base.Start fails. It is also called again when a polled serial
        /// number differs or a running reply has an unknown command ID, so every value it sets is
        /// overwritten rather than appended.
        /// </summary>
        public override bool Start()
        {
            if (m_cfgContact == null || m_msgBuilder == null)
                return false;

            if (!base.Start())
                return false;

            InstrumentDataInputSettings inputSettings;

            // Analog Data: the mini multiplexer has four 4-20 mA inputs, analog_01 to analog_04
            for (int analogIndex = 1; analogIndex <= 4; analogIndex++)
            {
                string key = string.Format(ParamAnalogDeviceFormatKey, analogIndex);
                // Trimmed so a value of only spaces counts as empty and means no sensor.
                string type = m_cfgDriver.Parameters.get_Param(key).Trim();

                AnalogSensorInfo analogSensorInfo = null;

                if (type.Length <= 0 || type.Equals(ParamAnalogDeviceTypeNone))
                {
                    analogSensorInfo = null;
                }
                else if (type.Equals(ParamAnalogDeviceTypeCustom))
                {
                    key = string.Format(ParamAnalogDataMinFormatKey, analogIndex);
                    // Custom channels take their scaling from four parameters; for channel 2 these
                    // are analog_02_data_min, analog_02_data_max, analog_02_data_units and
                    // analog_02_data_type.
                    double dataMin = ExpressConvert.StringToFloat(m_cfgDriver.Parameters.get_Param(key), true);
                    key = string.Format(ParamAnalogDataMaxFormatKey, analogIndex);
                    double dataMax = ExpressConvert.StringToFloat(m_cfgDriver.Parameters.get_Param(key), true);
                    key = string.Format(ParamAnalogDataUnitsFormatKey, analogIndex);
                    Units dataUnits = new Units(m_cfgDriver.Parameters.get_Param(key));
                    key = string.Format(ParamAnalogDataTypeFormatKey, analogIndex);
                    DataType dataType = new DataType(m_cfgDriver.Parameters.get_Param(key));

                    // The input side is fixed at 4 to 20 milliamps and the output side spans
                    // dataMin to dataMax in dataUnits. OnResponseData later calls AnalogToData on
                    // this object to scale each reading.
                    analogSensorInfo = new AnalogSensorInfo(null, type, 4, 20, UnitTypes.Milliamps, dataMin, dataMax, dataUnits, dataType);
                }
                else
                {
                    // Any other text is looked up as a known sensor type.
                    analogSensorInfo = AnalogSensors.GetByType(type);
                }

                // Stored by zero-based slot, so index 0 holds the analog_01 channel.
                m_arrSensorInfos[analogIndex - 1] = analogSensorInfo;

                // The contact's location is the default. It is replaced only when the
                // record-at-instrument-location parameter is empty or "0".
                int locationID = m_cfgContact.LocationID;
                key = string.Format(ParamAnalogRecordAtInstrumentLocationFormatKey, analogIndex);
                // From here key holds the parameter's value rather than a key name.
                key = m_cfgDriver.Parameters.get_Param(key);
                if (key.Length <= 0 || key.Equals("0"))
                {
                    key = string.Format(ParamAnalogLocationFormatKey, analogIndex);
                    key = m_cfgDriver.Parameters.get_Param(key);
                    // int.TryParse sets locationID to 0 when the text is not a number, so an
                    // unreadable location parameter gives location 0 instead of the contact's
                    // location.
                    int.TryParse(key, out locationID);
                }

                inputSettings = new InstrumentDataInputSettings();
                // Every channel starts disabled. OnResponseInit sets Enabled from the instrument's
                // GetDataEnables reply once the device has been identified.
                inputSettings.Enabled = false;
                inputSettings.InstrumentChannel = (short)analogIndex;
                inputSettings.LocationID = locationID;
                inputSettings.AggregateType = AggregateFunctionTypes.None;
                inputSettings.VirtualFlag = false;
                // Without a sensor the data type and units keep the settings object's defaults;
                // such a channel is skipped when recording.
                if (analogSensorInfo != null)
                {
                    inputSettings.DataType = analogSensorInfo.DataType;
                    inputSettings.Units = analogSensorInfo.DataUnits;
                }

                // A new settings object is stored on each Start, so nothing from a previous start
                // carries over.
                m_inputAnalogChannels[analogIndex - 1] = inputSettings;
            }

            LorledorStarModbusMsgCommandID commandGetDeviceInfo;

            // Get Device Info
            commandGetDeviceInfo = LorledorStarModbusMsgCommandID.GetDeviceInfo;
            // No delay, two retries and a 500 ms timeout. The reply goes to OnResponseDeviceInfo
            // and a timeout goes to OnTimeoutRestart.
            QueueMessage(
                m_msgBuilder.BuildMessage(commandGetDeviceInfo),
                (int)commandGetDeviceInfo,
                0,  // delay msecs
                2,  // Retries
                500,  // response timeout
                m_delResponseDeviceInfo,
                m_delTimeoutRestart);

            return true;
        }

        /// <summary>
        /// Queues the rest of start-up once the device is identified: GetDataEnables after a 500 ms
        /// delay, then SaveAll, then SetLocationNumber with the contact's location ID. It then
        /// requests a relay update through OnUpdateStatus. The SaveAll reply moves the driver to
        /// Running and starts the polling chain. SetLocationNumber has no reply handler, so only
        /// its timeout is acted on.
        /// </summary>
        private void SendInitCommands()
        {
            if (m_cfgDriver == null || m_cfgContact == null || m_msgBuilder == null)
                return;

            LorledorStarModbusMsgCommandID commandGetDataEnables;

            // Get Analog Data Enables
            commandGetDataEnables = LorledorStarModbusMsgCommandID.GetDataEnables;
            QueueMessage(
                m_msgBuilder.BuildMessage(commandGetDataEnables),
                (int)commandGetDataEnables,
                500,  // delay msecs
                2,  // Retries
                500,  // response timeout
                m_delResponseInit,
                m_delTimeoutRestart);

            LorledorStarModbusMsgCommandID commandSaveAll;

            // Save All
            commandSaveAll = LorledorStarModbusMsgCommandID.SaveAll;
            QueueMessage(
                m_msgBuilder.BuildMessage(commandSaveAll),
                (int)commandSaveAll,
                0,  // delay msecs
                2,  // Retries
                500,  // response timeout
                m_delResponseRunning,
                m_delTimeoutRestart);

            LorledorStarModbusMsgCommandID commandSetLocationNumber;

            // Set Location ID
            commandSetLocationNumber = LorledorStarModbusMsgCommandID.SetLocationNumber;
            QueueMessage(
                m_msgBuilder.BuildMessage(commandSetLocationNumber, (short)m_cfgContact.LocationID),
                (int)commandSetLocationNumber,
                0,  // delay msecs
                2,  // Retries
                500,  // response timeout
                null,
                m_delTimeoutRestart);

            // The update message carries no data; OnUpdateStatus itself returns early unless the
            // driver state and map version allow relay writes.
            OnUpdateStatus(new DriverMsgRtUpdateStatus());
        }

        /// <summary>
        /// After base.Stop, this returns at once if the state reads Stopped. Otherwise, instruments
        /// with map version 143 or later get all four relays switched off, and OnResponseStopping
        /// finishes the status. Older instruments have their status reset and logged immediately.
        /// </summary>
        public override void Stop()
        {
            base.Stop();

            // Don't do this unless we are running (not on first call in Configure)            
            if (DriverState == DriverState.Stopped)
                return;

            // Relays are written only from map version 143, the same gate OnUpdateStatus uses.
            if (m_msgBuilder != null && m_msgBuilder.ModbusMapVersion >= 143)
            {
                LorledorStarModbusMsgCommandID commandSetRelay;

                // Shut all relays when DortaTra is shutdown
                commandSetRelay = LorledorStarModbusMsgCommandID.SetRelay1;
                // Each relay-off command uses OnResponseStopping as its reply handler. That
                // handler completes the stop only once the queue is empty, which is after the last
                // of the four replies.
                QueueMessage(
                    m_msgBuilder.BuildMessage(commandSetRelay, false),
                    (int)commandSetRelay,
                    0,  // delay msecs
                    2,  // Retries
                    500,  // response timeout
                    m_delResponseStopping,
                    m_delTimeoutStop);

                commandSetRelay = LorledorStarModbusMsgCommandID.SetRelay2;
                QueueMessage(
                    m_msgBuilder.BuildMessage(commandSetRelay, false),
                    (int)commandSetRelay,
                    0,  // delay msecs
                    2,  // Retries
                    500,  // response timeout
                    m_delResponseStopping,
                    m_delTimeoutStop);

                commandSetRelay = LorledorStarModbusMsgCommandID.SetRelay3;
                QueueMessage(
                    m_msgBuilder.BuildMessage(commandSetRelay, false),
                    (int)commandSetRelay,
                    0,  // delay msecs
                    2,  // Retries
                    500,  // response timeout
                    m_delResponseStopping,
                    m_delTimeoutStop);

                commandSetRelay = LorledorStarModbusMsgCommandID.SetRelay4;
                QueueMessage(
                    m_msgBuilder.BuildMessage(commandSetRelay, false),
                    (int)commandSetRelay,
                    0,  // delay msecs
                    2,  // Retries
                    500,  // response timeout
                    m_delResponseStopping,
                    m_delTimeoutStop);
            }
            else
            {
                // There are no relays to clear, so the stopped status is written directly, the
                // same reset OnResponseStopping performs.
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

        /// <summary>
        /// Sets the four relays from their configured state statuses. It does nothing while
        /// starting or stopped, with no message builder, or below map version 143. Otherwise it
        /// drops relay commands still waiting in the queue and pushes fresh SetRelay commands to
        /// the front, with no reply or timeout handler.
        /// </summary>
        protected override void OnUpdateStatus(DriverMsgRtUpdateStatus msgUpdateStatus)
        {
            if (m_msgBuilder == null)
                return;

            if (DriverState == DriverState.Starting || DriverState == DriverState.Stopped)
                return;

            if (m_msgBuilder.ModbusMapVersion < 143)
                return;

            int i;
            CurrentStateStatus stateStatus;
            StatusKey statusKey;
            ConfigDriverParam configItem;
            string key;

            // Remove any status messages not yet sent (we want to replace them with new ones)
            for (i = m_qMessages.Count - 1; i >= 0; i--)
            {
                DriverMsg msge = m_qMessages.GetItemByIndex(i);
                if (msge == null || !(msge.Tag is DriverMsgTagRt))
                    continue;

                DriverMsgTagRt tag = (DriverMsgTagRt)msge.Tag;
                if (tag.CommandWasSent)
                    continue;

                if (tag.CommandID == (int)LorledorStarModbusMsgCommandID.SetRelay1 ||
                    tag.CommandID == (int)LorledorStarModbusMsgCommandID.SetRelay2 ||
                    tag.CommandID == (int)LorledorStarModbusMsgCommandID.SetRelay3 ||
                    tag.CommandID == (int)LorledorStarModbusMsgCommandID.SetRelay4)
                {
                    m_qMessages.RemoveAt(i);
                }
            }

            LorledorStarModbusMsgCommandID commandSetRelay;

            bool enable;
            for (i = 1; i <= 4; i++)
            {
                // See if any state status should be made true by the relay
                enable = false;
                key = string.Format(ParamRelayStatusFormatKey, i);
                configItem = m_cfgDriver.Parameters[key];
                if (configItem != null)
                {
                    statusKey = null;
                    // statusKey starts null, so a failed parse passes null to the lookup.
                    StatusKey.TryParse(configItem.Value, ref statusKey);
                    stateStatus = StatusServices.AllStateStatuses.GetItemByStatusKey(statusKey);
                    if (stateStatus != null)
                        enable = stateStatus.IsActive();
                }

                // Enable the driver's relay to continuously control an external device
                bool found = true;
                // Maps the relay number to its command; found guards the queue call against a
                // number with no command.
                switch (i)
                {
                    case 1:
                        commandSetRelay = LorledorStarModbusMsgCommandID.SetRelay1;
                        break;

                    case 2:
                        commandSetRelay = LorledorStarModbusMsgCommandID.SetRelay2;
                        break;

                    case 3:
                        commandSetRelay = LorledorStarModbusMsgCommandID.SetRelay3;
                        break;

                    case 4:
                        commandSetRelay = LorledorStarModbusMsgCommandID.SetRelay4;
                        break;

                    default:
                        commandSetRelay = (LorledorStarModbusMsgCommandID)short.MaxValue;
                        found = false;
                        break;
                }

                if (found)
                {
                    // Queued at the front so the relay change goes ahead of commands already
                    // waiting, such as the next poll.
                    QueueMessageToFront(
                        m_msgBuilder.BuildMessage(commandSetRelay, enable),
                        (int)commandSetRelay,
                        0,  // delay msecs
                        2,  // Retries
                        500,  // response timeout
                        null,  // Do nothing
                        null);
                }
            }
        }

        #endregion

        #region Driver Response Handlers

        /// <summary>
        /// Handles replies to the start-up reads; only GetDataEnables is acted on. Each channel's
        /// Enabled flag is set from the reply, then initial statuses are written. Any other command
        /// ID is ignored, and exceptions are logged rather than thrown.
        /// </summary>
        private void OnResponseInit(object sender, EventArgsDriverMsgResponse e)
        {
            if (e == null || e.Message == null || e.Message.CommandSent == null || e.Message.CommandSent.Tag == null)
                return;

            try
            {
                DriverMsgTagRt tag = (DriverMsgTagRt)e.Message.CommandSent.Tag;
                short[] readRegs;
                // Only a register-read reply carries registers; any other reply type leaves
                // readRegs null.
                if (e.Message is DriverMsgResponseModbusReadRegs)
                    readRegs = ((DriverMsgResponseModbusReadRegs)e.Message).ReadRegisters;
                else
                    readRegs = null;

                switch ((LorledorStarModbusMsgCommandID)tag.CommandID)
                {
                    ///////////////////////////////////////
                    // Get Data Enables response
                    ///////////////////////////////////////
                    case LorledorStarModbusMsgCommandID.GetDataEnables:
                        int regIndexStart;
                        int regIndexEnd;
                        int analogIndex = 0;
                        // Channel enables sit in register pairs from 30041 to 30071, stepping by
                        // two. analogIndex counts the pairs, so the first pair is channel 1.
                        for (regIndexStart = ModbusConvert.PlcAddressToZeroBasedAddress(30041),
                            regIndexEnd = ModbusConvert.PlcAddressToZeroBasedAddress(30071);
                            regIndexStart <= regIndexEnd;
                            regIndexStart += 2)
                        {
                            bool isEnabled;
                            // From map version 138, a channel is enabled when bit 0 of the second
                            // register of its pair is set: a pair of 0, 1 is enabled and 0, 2 is
                            // not. Older maps treat any nonzero first register as enabled.
                            if (m_msgBuilder.ModbusMapVersion >= 138)
                            {
                                ushort highBits = (ushort)readRegs[regIndexStart + 1];
                                isEnabled = (highBits & 0x0001) == 1;
                            }
                            else
                            {
                                isEnabled = (readRegs[regIndexStart] != 0);
                            }
                            m_inputAnalogChannels[analogIndex].Enabled = isEnabled;
                            analogIndex++;
                        }

                        // Runs after every flag is set, because InitDataStatuses writes a Sampling
                        // status only for enabled channels that have a sensor.
                        InitDataStatuses();
                        break;

                    default:
                        break;
                }
            }
            catch (Exception ex)
            {
                DiagnosticServices.Log(ex);
            }
        }

        /// <summary>
        /// Drives the running poll loop. The SaveAll reply marks the driver Running and queues the
        /// first GetSerialNumber one sample period later. Each serial-number reply that matches the
        /// identified instrument queues GetData at once and the next GetSerialNumber one period
        /// later, so the chain continues while the IDs match. A different ID or an unexpected
        /// command restarts through Start.
        /// </summary>
        private void OnResponseRunning(object sender, EventArgsDriverMsgResponse e)
        {
            if (e == null || e.Message == null || e.Message.CommandSent == null || e.Message.CommandSent.Tag == null)
                return;

            try
            {
                DriverMsgTagRt tag = (DriverMsgTagRt)e.Message.CommandSent.Tag;
                short[] readRegs;
                if (e.Message is DriverMsgResponseModbusReadRegs)
                    readRegs = ((DriverMsgResponseModbusReadRegs)e.Message).ReadRegisters;
                else
                    readRegs = null;

                LorledorStarModbusMsgCommandID commandID;
                int delaySecsPrimary;

                switch ((LorledorStarModbusMsgCommandID)tag.CommandID)
                {
                    ///////////////////////////////////////
                    // Save All response
                    ///////////////////////////////////////
                    case LorledorStarModbusMsgCommandID.SaveAll:
                        UpdateDriverState(DriverState.Running);
                        Log(true, false, Strings.LogDriverRTInstrumentStarted);

                        if (m_statusContact != null)
                        {
                            // Update status
                            m_statusContact.DriverMessage = Strings.DriverStatusSampling;
                            UpdateDriverStatus();
                        }

                        // Get the serial number
                        commandID = LorledorStarModbusMsgCommandID.GetSerialNumber;
                        // The sample period in seconds becomes milliseconds: a parameter of 120
                        // gives 120000, and 0 or a negative value falls back to 60, giving 60000.
                        delaySecsPrimary = int.Parse(m_cfgDriver.Parameters.get_Param(ParamSampleTimeKey));
                        if (delaySecsPrimary <= 0) delaySecsPrimary = ParamSampleTimeDefault;
                        delaySecsPrimary *= 1000;
                        QueueMessage(
                            m_msgBuilder.BuildMessage(commandID),
                            (int)commandID,
                            delaySecsPrimary,  // delay msecs
                            2,  // Retries
                            500,  // response timeout
                            m_delResponseRunning,
                            m_delTimeoutRestart);
                        break;

                    ///////////////////////////////////////
                    // Get Serial Number response
                    ///////////////////////////////////////
                    case LorledorStarModbusMsgCommandID.GetSerialNumber:
                        // Make sure it is the right instrument
                        if (m_statusContact.InstrumentID == ExpressConvert.ShortsToInt(readRegs[0], readRegs[1]))
                        {
                            // Get the Analog Data
                            commandID = LorledorStarModbusMsgCommandID.GetData;
                            // Reached when registers 0 and 1 of the reply, joined by ShortsToInt,
                            // equal the serial number stored by OnResponseDeviceInfo. Data is read
                            // with no delay and a 1000 ms timeout, twice the 500 ms used
                            // elsewhere, and the reply goes to OnResponseData.
                            QueueMessage(
                                m_msgBuilder.BuildMessage(commandID),
                                (int)commandID,
                                0,  // delay msecs
                                2,  // Retries
                                1000,  // response timeout
                                m_delResponseData,
                                m_delTimeoutRestart);

                            // Get the serial number (to keep the driver going)
                            commandID = LorledorStarModbusMsgCommandID.GetSerialNumber;
                            // The period is read again from the parameters on every cycle, so a
                            // changed sample time takes effect from the next poll.
                            delaySecsPrimary = int.Parse(m_cfgDriver.Parameters.get_Param(ParamSampleTimeKey));
                            if (delaySecsPrimary <= 0) delaySecsPrimary = ParamSampleTimeDefault;
                            delaySecsPrimary *= 1000;
                            QueueMessage(
                                m_msgBuilder.BuildMessage(commandID),
                                (int)commandID,
                                delaySecsPrimary,  // delay msecs
                                2,  // Retries
                                500,  // response timeout
                                m_delResponseRunning,
                                m_delTimeoutRestart);
                        }
                        else
                        {
                            // Instrument ID doesn't match so restart
                            Log(true, true, Strings.LogDriverRTNewInstrumentDetected);
                            // Start reads the configuration again and queues GetDeviceInfo, so the
                            // new unit is identified from the beginning.
                            Start();
                        }
                        break;

                    default:
                        // If we don't know what message got us here, we just restart just to be safe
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
        /// Runs as each relay-off reply arrives during Stop. It writes the stopped status and log
        /// entry only when the queue has no messages left, so earlier replies do nothing.
        /// </summary>
        protected override void OnResponseStopping(object sender, EventArgsDriverMsgResponse e)
        {
            if (m_qMessages == null)
                return;

            // Are we done yet?
            if (m_qMessages.Count <= 0)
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

        /// <summary>
        /// Identifies the connected unit from the device-info registers: serial number, model,
        /// firmware text, map version and firmware version. A model other than MUX records an error
        /// status and restarts. Otherwise the instrument record is found by serial number or added,
        /// its firmware version is refreshed, errors are cleared, and SendInitCommands queues the
        /// rest of start-up. A reply with no registers returns without queuing anything; a reply
        /// that is not a register read throws in the cast and is logged.
        /// </summary>
        private void OnResponseDeviceInfo(object sender, EventArgsDriverMsgResponse e)
        {
            if (m_cfgContact == null || e == null || e.Message == null)
                return;

            try
            {
                DriverMsgResponseModbusReadRegs responseDeviceInfo = (DriverMsgResponseModbusReadRegs)e.Message;
                if (responseDeviceInfo.ReadRegisters == null)
                    return;
                if (responseDeviceInfo.ReadRegisters.Length == 0)
                    return;

                // Serial Number
                int regIndex = ModbusConvert.PlcAddressToZeroBasedAddress(40005);
                int regIndex2 = ModbusConvert.PlcAddressToZeroBasedAddress(40006);
                // Registers 40005 and 40006 form the serial number. It is stored as the
                // InstrumentID that each later GetSerialNumber reply is checked against.
                int serialNumber = ExpressConvert.ShortsToInt(responseDeviceInfo.ReadRegisters[regIndex], responseDeviceInfo.ReadRegisters[regIndex2]);
                m_statusContact.InstrumentID = serialNumber;

                // Model Number
                regIndex = ModbusConvert.PlcAddressToZeroBasedAddress(40007);
                // The model text spans regIndex to regIndex + 7 and is trimmed before the MUX
                // check.
                string model = ExpressConvert.ShortsToStr(responseDeviceInfo.ReadRegisters, regIndex, regIndex + 7).Trim();

                // Firmware
                regIndex = ModbusConvert.PlcAddressToZeroBasedAddress(40015);
                // The firmware text becomes the new instrument's firmware field and the source of
                // its name.
                string firmware = ExpressConvert.ShortsToStr(responseDeviceInfo.ReadRegisters, regIndex, regIndex + 7).Trim();

                // Map Version
                regIndex = ModbusConvert.PlcAddressToZeroBasedAddress(40001);
                // The map version gates behaviour elsewhere: 138 and later changes how channel
                // enables are read, and 143 and later allows relay writes.
                m_msgBuilder.ModbusMapVersion = responseDeviceInfo.ReadRegisters[regIndex];

                // Firmware Version
                regIndex = ModbusConvert.PlcAddressToZeroBasedAddress(40004);
                // The numeric firmware version is kept as text and compared with the stored record
                // to decide whether to update it.
                m_siFirmwareVersion = responseDeviceInfo.ReadRegisters[regIndex].ToString();

                // Check Model Number - must be a MUX
                if (!model.ToUpper().Equals("MUX"))
                {
                    m_statusContact.DataCollectionErrorOccurred = false;
                    m_statusContact.MeasurementErrorOccurred = false;
                    m_statusContact.DriverMessage = string.Empty;
                    m_statusContact.ErrorMessages.Clear();
                    m_statusContact.ErrorMessages.Add(Strings.DriverStatusNotAnLorledorMultiplexer);
                    UpdateDriverStatus();

                    Log(false, true, Strings.LogDriverRTInstrumentNotLorledorMultiplexer);

                    // The restart timeout handler is called directly with no timeout details, so a
                    // wrong model is handled like a failed start.
                    OnTimeoutRestart(sender, null);
                    return;
                }

                // Find or add the instrument
                ConfigInstrument configInstrument = InstrumentServices.Items.GetItemById(serialNumber);
                if (configInstrument == null)
                {
                    // Add a new record
                    configInstrument = new ConfigInstrument(
                        serialNumber,
                        firmware,
                        InstrumentServices.MakeName(firmware),
                        ConfigInstrument.NeverDownloadedDate,
                        0f,
                        UnitTypes.None,
                        m_siFirmwareVersion,
                        Strings.CalDueDateNotSupported);

                    if (configInstrument == null)
                        return;

                    // If Add reports failure, the method returns before clearing errors or sending
                    // the init commands, so start-up stops here.
                    if (!InstrumentServices.Items.Add(configInstrument))
                        return;
                }
                else
                {
                    // Update the instrument's firmware information
                    if (configInstrument.FirmwareVersion != m_siFirmwareVersion)
                    {
                        configInstrument.FirmwareVersion = m_siFirmwareVersion;
                        // The record is written back only when the firmware version has changed.
                        InstrumentServices.Update(configInstrument.InstrumentID);
                    }
                }

                // Cleared before SendInitCommands so an earlier wrong-model message does not
                // remain.
                m_statusContact.DataCollectionErrorOccurred = false;
                m_statusContact.MeasurementErrorOccurred = false;
                m_statusContact.ErrorMessages.Clear();
                UpdateDriverStatus();

                // Start polling loop
                SendInitCommands();
            }
            catch (Exception ex)
            {
                DiagnosticServices.Log(ex);
            }
        }

        /// <summary>
        /// Records one sample per configured channel from a GetData reply. It reads the status byte
        /// and the enable mask, then converts each channel's register pair to a reading. A data
        /// point is written when the channel is enabled both locally and on the instrument and the
        /// reading lies between 1.9 and 20.1; otherwise a Suspended sensor-failure status is
        /// written. Finally the contact's error list, alarm count and log are refreshed.
        /// </summary>
        protected override void OnResponseData(object sender, EventArgsDriverMsgResponse e)
        {
            // Set when at least one channel writes a data point; it only decides which log message
            // follows.
            bool keepPolling = false;

            if (e == null || e.Message == null)
                return;

            if (m_cfgDriver == null || m_cfgContact == null || m_statusContact == null)
                return;

            try
            {
                short[] arrDataRegs = ((DriverMsgResponseModbusReadRegs)e.Message).ReadRegisters;

                // Samples are dropped if there is no instrument record for the identified serial
                // number.
                ConfigInstrument instrument = InstrumentServices.Items.GetItemById(m_statusContact.InstrumentID);
                if (instrument == null)
                    return;

                // *********************
                // * Lower 16 data regs
                // *********************

                // Get the status bits
                int regData = 30007;
                regData = ModbusConvert.PlcAddressToZeroBasedAddress(regData);
                // The status byte is the low eight bits of the register after 30007's index; the
                // cast discards the upper byte.
                byte rawStatus = (byte)arrDataRegs[regData + 1];
                DateTime timeStamp = DateTime.Now;

                // Clear any "fatal" alarm conditions so we can turn off the driver and show the problem in the status
                rawStatus &= 0xEF;  // Air flow alarm
                // 0xEF clears bit 4 and 0xDF clears bit 5, so a raw byte of 0x3F reaches Status as
                // 0x0F.
                rawStatus &= 0xDF;  // Battery charging (voltage too low alarm)
                Status status = new Status(rawStatus);

                // Update instrument last download
                instrument.LastDownload = DateTime.Now;
                // LastDownload is updated on every reply that gets this far, whether or not any
                // channel yields a point.
                InstrumentServices.Update(instrument.InstrumentID);

                // Create Data
                DataSetWriter writer = new DataSetWriter();
                writer.DataCollectionType = DataCollectionTypes.Continuous;
                writer.InstrumentContactID = m_statusContact.ContactID;
                writer.InstrumentID = m_statusContact.InstrumentID;

                // All bits set makes every channel count as enabled on instruments below map
                // version 138, which are not read for this register.
                ushort analogsEnabled = ushort.MaxValue;
                if (m_msgBuilder.ModbusMapVersion >= 138)
                {
                    regData = 30073;
                    regData = ModbusConvert.PlcAddressToZeroBasedAddress(regData);
                    // From map version 138, the register at 30073 is a bitmask with bit 0 for
                    // channel 1.
                    analogsEnabled = (ushort)arrDataRegs[regData + 0];
                }

                bool isEnabled;
                double floatCounts;
                DataPoint dataPoint;
                int analogIndex = 0;
                for (int regIndex = ModbusConvert.PlcAddressToZeroBasedAddress(30041),
                    regIndex2 = ModbusConvert.PlcAddressToZeroBasedAddress(30071);
                    regIndex <= regIndex2;
                    regIndex += 2)
                {
                    // The mask shifts right after each pair, so 0x0005 enables channels 1 and 3
                    // and disables channels 2 and 4.
                    isEnabled = (analogsEnabled & 0x0001) == 1;
                    analogsEnabled >>= 1;

                    AnalogSensorInfo analogSensorInfo = m_arrSensorInfos[analogIndex];
                    if (analogSensorInfo != null)
                    {
                        // The pair is joined into an int, its word order is swapped with
                        // SwapWords, and the result is converted with IntToFloat. This gives the
                        // reading compared with the 1.9 to 20.1 window.
                        floatCounts = ExpressConvert.IntToFloat(ExpressConvert.SwapWords(ExpressConvert.ShortsToInt(arrDataRegs[regIndex], arrDataRegs[regIndex + 1])));
                        // Copies the channel's settings into the writer before either write, so
                        // the following point or status uses this channel's settings.
                        m_inputAnalogChannels[analogIndex].CopySettingsTo(writer);
                        // A reading of 12.0 on a channel enabled both ways is scaled and recorded;
                        // 0.5 or 21.0 fails the window and writes the Suspended status instead.
                        if (m_inputAnalogChannels[analogIndex].Enabled && isEnabled && floatCounts > 1.9 && floatCounts < 20.1)
                        {
                            // Analog
                            floatCounts = analogSensorInfo.AnalogToData(floatCounts);
                            dataPoint = new DataPoint(floatCounts, timeStamp, status);
                            writer.WriteDataPoint(dataPoint);
                            keepPolling = true;
                        }
                        else
                        {
                            // Track problem
                            writer.WriteStatus(DataCollectionState.Suspended, Strings.DataCollectionErrorSensorFailure, timeStamp);
                        }
                    }
                    analogIndex++;
                }

                // Get Status
                m_statusContact.ErrorMessages.Clear();
                // The error list is rebuilt from the data sets this reply wrote to, with
                // collection errors first and measurement errors after.
                StringSet setErrors = writer.DataSetsLastWrittenTo.GetDataCollectionErrorMessages();
                m_statusContact.DataCollectionErrorOccurred = (setErrors.Count > 0);
                m_statusContact.ErrorMessages.AddRange(setErrors);

                setErrors = writer.DataSetsLastWrittenTo.GetMeasurementErrorMessages();
                m_statusContact.MeasurementErrorOccurred = (setErrors.Count > 0);
                m_statusContact.ErrorMessages.AddRange(setErrors);

                UpdateDriverStatus();

                // Update driver's instrument alarm count for the instrument **contact**
                UpdateInstrumentAlarmStatus(writer.DataSetsLastWrittenTo);

                // Save and Log
                string msgSaveAndLog;
                // With a data point, the log carries the recorded-data message plus any errors
                // joined by "; ". With none, only a non-empty error list is logged.
                if (keepPolling)
                {
                    msgSaveAndLog = string.Format(Strings.LogDriverRTRecordedData, timeStamp.ToString());
                    if (m_statusContact.ErrorMessages.Count <= 0)
                    {
                        Log(false, false, msgSaveAndLog);
                    }
                    else
                    {
                        msgSaveAndLog += " (" + m_statusContact.ErrorMessages.ToString("; ") + ")";
                        Log(false, true, msgSaveAndLog);
                    }
                }
                else if (m_statusContact.ErrorMessages.Count > 0)
                {
                    msgSaveAndLog = m_statusContact.ErrorMessages.ToString("; ");
                    Log(false, true, msgSaveAndLog);
                }
            }
            catch (Exception ex)
            {
                DiagnosticServices.Log(ex);
            }
        }

        /// <summary>
        /// This driver records its samples in OnResponseData and downloads no data buffer, so
        /// there is nothing to save here.
        /// </summary>
        protected override bool SaveData(short[] arrDataRegs, bool isBuffered, ref DataSetWriter writer, ref bool stopBufferDownload, ref DateTime timeStamp)
        {
            return false;
        }

        #endregion

        #region Other Routines

        /// <summary>
        /// Writes a Sampling status for each channel that is enabled and has a sensor. It then
        /// resets the contact's statuses not among the data sets just written and updates the alarm
        /// count. It is called once the enable flags are known from GetDataEnables.
        /// </summary>
        protected override void InitDataStatuses()
        {
            DataSetWriter writer;
            // One timestamp is shared by every status written in this pass.
            DateTime timeStamp = DateTime.Now;

            writer = new DataSetWriter();
            writer.InstrumentContactID = m_statusContact.ContactID;
            writer.InstrumentID = m_statusContact.InstrumentID;
            writer.DataCollectionType = DataCollectionTypes.Continuous;

            for (int sensorIndex = 0; sensorIndex <= m_inputAnalogChannels.Length - 1; sensorIndex++)
            {
                if (m_inputAnalogChannels[sensorIndex].Enabled && m_arrSensorInfos[sensorIndex] != null)
                {
                    m_inputAnalogChannels[sensorIndex].CopySettingsTo(writer);
                    writer.WriteStatus(DataCollectionState.Sampling, timeStamp);
                }
            }

            // Reset all previous monitored channels with no data
            DataSetServices.ResetInstrumentContactStatusesNotIn(m_cfgContact.ContactID, writer.DataSetsLastWrittenTo);

            // Update driver's instrument alarm count for the instrument **contact**
            UpdateInstrumentAlarmStatus();
        }

        /// <summary>
        /// Turns a Modbus exception reply into a timeout for the command that was sent, so it
        /// follows that command's timeout handling rather than a reply handler. Other messages go
        /// to the base class, and null returns false.
        /// </summary>
        public override bool HandleMessage(DriverMsg msg)
        {
            if (msg == null)
                return false;

            if (msg is DriverMsgResponseModbusException)
            {
                DriverMsgResponseModbusException msgException = (DriverMsgResponseModbusException)msg;
                OnTimeout(new DriverMsgTimeout(msg.DriverID, msg.Tag, msgException.CommandSent));
                return true;
            }

            return base.HandleMessage(msg);
        }

        #endregion
    }
}
