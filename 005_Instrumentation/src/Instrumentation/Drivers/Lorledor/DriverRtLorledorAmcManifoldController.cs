/*
 * Drives a Modbus manifold controller through a fixed life cycle. Start asks for device info, and
 * OnResponseDeviceInfo checks that the unit reports product CONTROLLER and a model containing AMC.
 * SendInitCommands then queues a setup sequence; OnResponseInit uses its replies to fill the
 * serial and analog channel settings and the manifold position list. The InstrumentStart reply
 * hands control to OnResponseRunning, which loops serial-number and status polls and fetches a
 * record whenever the status shows new data. SaveData turns each record into sample-time and
 * channel points, filed under the location that GetPositionLocationID maps from the reported
 * position. SendMessage and the SetClockHigh reply pass one timestamp through message tags, so
 * both clock words come from the same moment.
 */
using System;
using System.Collections.Generic;
using Bribelio.Core.Collections;
using Bribelio.Instrumentation;
using DortaTra.Core;
using Instrumentation.Protocols.Lorledor;
using DortaTra.Database;
using DortaTra.Database.Instrumentation.Devices;
using DortaTra.Database.DataSets;
using DortaTra.Database.Locations;
using DortaTra.DataStructures.DataSets;
using DortaTra.DataStructures.Instrumentation.Devices;
using DortaTra.DataStructures.Instrumentation.Drivers;
using DortaTra.Instrumentation.Drivers;
using Logging;
using Instrumentation.Protocols.Modbus;

namespace Instrumentation.Drivers.Lorledor
{
   /// <summary>
   /// Keeps state between callbacks: the channel settings filled during initialisation, the
   /// manifold position list and the inherited clock-update flag. The response handlers read and
   /// write these in the order the queued replies arrive.
   /// </summary>
   public class DriverRtLorledorAmcManifoldController : DriverRtModbus
   {
      #region "Constants"

      /// <summary>
      /// Unit manifold position sequence parameter key format
      /// </summary>
      public const string ParamPositionLocationFormatKey = "position_{0:00}_location";

      #endregion "Constants"

      #region "Fields"
      
      /// <summary>
      /// List of unit manifold positions
      /// </summary>
      private List<int> m_colManifoldPositionSequence;

      /// <summary>
      /// Holds four serial-port channel settings, indexed 0 to 3, which the constructor gives Min,
      /// Max, Average and Trend in that order. The init replies and SaveData walk the two-register
      /// slots from 30009 to 30015 in this same index order.
      /// </summary>
      private InstrumentDataInputSettings[] m_inputSerialChannels = new InstrumentDataInputSettings[4];

      #endregion "Fields"

      #region "Constructors"

      /// <summary>
      /// Default constructor.
      /// </summary>
      public DriverRtLorledorAmcManifoldController()
      {
         InstrumentDataInputSettings settings = null;

         // The sample-time series is always enabled and kept in seconds. SaveData and
         // InitDataStatuses copy it into the writer for every location.
         m_inputSampleTime = new InstrumentDataInputSettings();
         m_inputSampleTime.Enabled = true;
         m_inputSampleTime.DataType = DataTypes.SampleTime;
         m_inputSampleTime.Units = UnitTypes.Seconds;

         // Each serial entry reads from instrument channel 0 and takes its aggregate from its
         // index, so index 2 becomes Average.
         for (int iChannelID = 0; iChannelID <= m_inputSerialChannels.Length - 1; iChannelID++)
         {
            settings = new InstrumentDataInputSettings();
            settings.InstrumentChannel = 0;
            switch (iChannelID % 4)
            {
               case 0:
                  settings.AggregateType = AggregateFunctionTypes.Min;
                  break;
               case 1:
                  settings.AggregateType = AggregateFunctionTypes.Max;
                  break;
               case 2:
                  settings.AggregateType = AggregateFunctionTypes.Average;
                  break;
               case 3:
                  settings.AggregateType = AggregateFunctionTypes.Trend;
                  break;
            }
            m_inputSerialChannels[iChannelID] = settings;
         }

         // Analog entries come in groups of four per physical channel: the channel number is index
         // / 4 + 1 and the aggregate comes from index % 4. For example, index 6 gives channel 2
         // Average and index 7 gives channel 2 Trend.
         for (int iChannelID = 0; iChannelID <= m_inputAnalogChannels.Length - 1; iChannelID++)
         {
            settings = new InstrumentDataInputSettings();
            settings.InstrumentChannel = Convert.ToInt16((iChannelID / 4) + 1);
            switch (iChannelID % 4)
            {
               case 0:
                  settings.AggregateType = AggregateFunctionTypes.Min;
                  break;
               case 1:
                  settings.AggregateType = AggregateFunctionTypes.Max;
                  break;
               case 2:
                  settings.AggregateType = AggregateFunctionTypes.Average;
                  break;
               case 3:
                  settings.AggregateType = AggregateFunctionTypes.Trend;
                  break;
            }
            m_inputAnalogChannels[iChannelID] = settings;
         }

         // Binds the base driver's callback slots to this class's handlers. The buffered-data and
         // buffer-download slots are left null, so the only data path bound here is the GetData
         // poll issued from OnResponseRunning.
         m_delResponseInit = OnResponseInit;
         m_delResponseRunning = OnResponseRunning;
         m_delResponseStopping = OnResponseStopping;
         m_delResponseDeviceInfo = OnResponseDeviceInfo;
         m_delResponseData = OnResponseData;
         m_delTimeoutRestart = OnTimeoutRestart;
         m_delTimeoutStop = OnTimeoutStop;
         m_delResponseDataBuffer = null;
         m_delResponseBufferDownload = null;

         // unit specific
         m_colManifoldPositionSequence = new List<int>();
      }

      #endregion "Constructors"

      #region "Methods"

      // Command Specific - Start implementation

      /// <summary>
      /// Attempt to start the driver
      /// </summary>
      public override bool Start()
      {
         // Without contact config or a message builder nothing can be built or queued, so Start
         // reports failure before touching base state.
         if (m_cfgContact == null || m_msgBuilder == null)
         {
            return false;
         }

         // base.Start must succeed before the position list is reset and the device-info request
         // is queued.
         if (!base.Start()) return false;


         // Restart paths such as a serial mismatch call Start again. The GetManifoldSequence
         // replies append to this list, so without the clear a new sequence would be added after
         // the old one.
         m_colManifoldPositionSequence.Clear();
         
         LorledorStarModbusMsgCommandID commandId = LorledorStarModbusMsgCommandID.GetDeviceInfo;
         // Device info is the first request, and its reply decides whether the init sequence is
         // sent at all.
         QueueMessage(m_msgBuilder.BuildMessage(commandId), (int) commandId, 0, 2, 500, m_delResponseDeviceInfo, m_delTimeoutRestart);

         return true;
      }

      /// <summary>
      /// Send the available initial modbus commands
      /// </summary>
      private void SendInitCommands()
      {
         DriverMsgCommandModbusReadRegs readMsg = null;
         LorledorStarModbusMsgCommandID commandID = LorledorStarModbusMsgCommandID.PumpStart;

         // All three are needed to build and address the commands. Returning here queues no
         // InstrumentStart, so the running loop is never reached from this path.
         if (m_cfgDriver == null || m_cfgContact == null || m_msgBuilder == null) return;

         // Get Init commands
         commandID = LorledorStarModbusMsgCommandID.SetModeRemote;
         // Commands run in queue order: remote mode, stop, clear stored data, read setup, set the
         // clock, then start. The SetModeRemote reply clears the error flags and the status
         // message.
         QueueMessage(m_msgBuilder.BuildMessage(commandID), (int) commandID, 0, 2, 1000, m_delResponseInit, m_delTimeoutRestart);

         commandID = LorledorStarModbusMsgCommandID.InstrumentStop;
         QueueMessage(m_msgBuilder.BuildMessage(commandID), (int) commandID, 500, 2, 1000, null, m_delTimeoutRestart);
         
         commandID = LorledorStarModbusMsgCommandID.DeleteData;
         QueueMessage(m_msgBuilder.BuildMessage(commandID), (int) commandID, 100, 2, 1000, null, m_delTimeoutRestart);

         // The position list spans three register reads that share one command ID: 46001 for 100,
         // 46101 for 100 and 46201 for 56, 256 registers in all. OnResponseInit appends values
         // until it meets a zero and ignores later blocks once the list ends in zero.
         commandID = LorledorStarModbusMsgCommandID.GetManifoldSequence;
         readMsg = new DriverMsgCommandModbusReadRegs(DriverID, null, Convert.ToInt16(this.m_msgBuilder.DeviceAddress), 46001, 100);
         QueueMessage(readMsg, (int) commandID, 500, 2, 1000, m_delResponseInit, m_delTimeoutRestart);
         readMsg = new DriverMsgCommandModbusReadRegs(DriverID, null, Convert.ToInt16(this.m_msgBuilder.DeviceAddress), 46101, 100);
         QueueMessage(readMsg, (int) commandID, 0, 2, 1000, m_delResponseInit, m_delTimeoutRestart);
         readMsg = new DriverMsgCommandModbusReadRegs(DriverID, null, Convert.ToInt16(this.m_msgBuilder.DeviceAddress), 46201, 56);
         QueueMessage(readMsg, (int) commandID, 0, 2, 1000, m_delResponseInit, m_delTimeoutRestart);

         // Enables, types and units are each read as one block and decoded by the same slot walk,
         // so channel index n maps to the nth two-register slot in every reply. Units must come
         // last because its reply finalises the position list and calls InitDataStatuses, which
         // depends on the Enabled flags set by the earlier two replies.
         commandID = LorledorStarModbusMsgCommandID.GetDataEnables;
         QueueMessage(m_msgBuilder.BuildMessage(commandID), (int) commandID, 0, 2, 500, m_delResponseInit, m_delTimeoutRestart);

         commandID = LorledorStarModbusMsgCommandID.GetDataTypes;
         QueueMessage(m_msgBuilder.BuildMessage(commandID), (int) commandID, 0, 2, 500, m_delResponseInit, m_delTimeoutRestart);

         commandID = LorledorStarModbusMsgCommandID.GetDataUnits;
         QueueMessage(m_msgBuilder.BuildMessage(commandID), (int) commandID, 0, 2, 500, m_delResponseInit, m_delTimeoutRestart);

         // SetClockLow must directly follow SetClockHigh. SendMessage stores the current time in
         // the high command's tag, and the high command's reply copies that tag onto the message
         // at the top of the queue, so the low word comes from the same value.
         commandID = LorledorStarModbusMsgCommandID.SetClockHigh;
         QueueMessage(m_msgBuilder.BuildMessage(commandID, (short)0), (int)commandID, 0, 2, 500, m_delResponseInit, m_delTimeoutRestart);

         commandID = LorledorStarModbusMsgCommandID.SetClockLow;
         QueueMessage(m_msgBuilder.BuildMessage(commandID, (short)0), (int)commandID, 0, 2, 500, null, m_delTimeoutRestart);

         commandID = LorledorStarModbusMsgCommandID.SaveClock;
         // The SaveClock reply clears m_bUpdateClock, which ends the clock-update request checked
         // in the running loop.
         QueueMessage(m_msgBuilder.BuildMessage(commandID), (int)commandID, 0, 2, 500, m_delResponseInit, m_delTimeoutRestart);

         commandID = LorledorStarModbusMsgCommandID.SetDataIndex;
         QueueMessage(m_msgBuilder.BuildMessage(commandID, (short)(-1)), (int)commandID, 0, 2, 500, null, m_delTimeoutRestart);

         commandID = LorledorStarModbusMsgCommandID.InstrumentStart;
         // The InstrumentStart reply goes to OnResponseRunning, which switches the driver to
         // Running and starts the polling cycle.
         QueueMessage(m_msgBuilder.BuildMessage(commandID), (int) commandID, 0, 2, 1000, m_delResponseRunning, m_delTimeoutRestart);
      }

      /// <summary>
      /// Attempt to Stop the driver
      /// </summary>
      public override void Stop()
      {
         // Base Stop runs first. Without a message builder no commands can be built, so the state
         // is set to Stopped directly.
         base.Stop();

         if (m_msgBuilder == null)
         {
            UpdateDriverState(DriverState.Stopped);
            return;
         }

         LorledorStarModbusMsgCommandID commandID = LorledorStarModbusMsgCommandID.InstrumentStop;
         // The instrument is stopped and then returned to local mode; replies and timeouts for
         // both go to the stopping handlers.
         QueueMessage(m_msgBuilder.BuildMessage(commandID), (int)commandID, 0, 2, 500, m_delResponseStopping, m_delTimeoutStop);

         commandID = LorledorStarModbusMsgCommandID.SetModeLocal;
         QueueMessage(m_msgBuilder.BuildMessage(commandID), (int)commandID, 500, 2, 500, m_delResponseStopping, m_delTimeoutStop);
      }
      
      /// <summary>
      /// Handles a Init response
      /// </summary>
      /// <param name="sender">Event sender</param>
      /// <param name="e">Event arguments</param>
      private void OnResponseInit(object sender, EventArgsDriverMsgResponse e)
      {
         InstrumentDataInputSettings inputInfo = null;
         DriverMsgTagRt tag = null;
         short[] arrShorts = null;
         string sData = null;
         int iRegID = 0;
         int iEndID = 0;
         int iChannelID = 0;

         // A reply without a sent command or tag carries no command ID to dispatch on, so it is
         // dropped.
         if (e == null) return;
         if (e.Message == null) return;
         if (e.Message.CommandSent == null) return;
         if (e.Message.CommandSent.Tag == null) return;

         try
         {
            tag = (DriverMsgTagRt)e.Message.CommandSent.Tag;
            // Only register-read replies carry a register array. Write replies leave arrShorts
            // null, and the cases handling write commands do not read it.
            if (e.Message is Instrumentation.Protocols.Modbus.DriverMsgResponseModbusReadRegs)
            {
               
               arrShorts = ((Instrumentation.Protocols.Modbus.DriverMsgResponseModbusReadRegs)e.Message).ReadRegisters;
            }
            else
            {
               arrShorts = null;
            }
            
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
                  // The message now at the top of the queue is the SetClockLow queued right after
                  // SetClockHigh. Copying the high command's time value into its tag lets
                  // SendMessage write the matching low word.
                  DriverMsg msg = m_qMessages.Top;
                  if (msg != null)
                  {
                     ((DriverMsgTagRt)msg.Tag).Tag = tag.Tag;
                  }
                  break;
               case LorledorStarModbusMsgCommandID.SaveClock:
                  Log(false, false, Strings.LogDriverRTInstrumentClockUpdated);
                  m_bUpdateClock = false;
                  break;
               case LorledorStarModbusMsgCommandID.GetManifoldSequence:
                  int iMfoldIndx = -1;
                  int iIndx = 0;

                  // Appending runs only when the list is empty or its last value is non-zero. For
                  // example, a first block of 3, 5, 7, 0 gives [3, 5, 7, 0], and the second and
                  // third blocks are then skipped. A first block with no zero appends all 100
                  // values, and the next block continues the list.
                  iMfoldIndx = m_colManifoldPositionSequence.Count - 1;
                  if (m_colManifoldPositionSequence.Count <= 0 || m_colManifoldPositionSequence[iMfoldIndx] != 0)
                  {
                     int iSeq = 0;
                     for (iIndx = 0; iIndx <= (arrShorts.Length - 1); iIndx++)
                     {
                        iSeq = Convert.ToInt32(arrShorts[iIndx]);
                        m_colManifoldPositionSequence.Add(iSeq);
                        if (iSeq == 0) break; 
                     }
                  }
                  break;
               case LorledorStarModbusMsgCommandID.GetDataEnables:
                  // The position index variable is reused as a channel counter. Map versions 138
                  // and later take the enable from bit 0 of the second register of each slot;
                  // older maps treat any non-zero first register as enabled.
                  iMfoldIndx = 0;
                  iRegID = ModbusConvert.PlcAddressToZeroBasedAddress(30009);
                  iEndID = ModbusConvert.PlcAddressToZeroBasedAddress(30015);
                  for (iRegID = iRegID; iRegID <= iEndID; iRegID += 2) // This is a short address
                  {
                     Boolean bValue = false;
                     if (m_msgBuilder.ModbusMapVersion >= 138)
                     {
                        // Datalog mask Week 19/Feb/2018 
                        bValue = (arrShorts[iRegID + 1] & 1) == 1;
                     }
                     else
                     {
                        bValue = arrShorts[iRegID] != 0;
                     }
                     inputInfo = m_inputSerialChannels[iMfoldIndx];
                     inputInfo.Enabled = bValue;
                     iMfoldIndx++; 
                  }

                  // The same rule applies to the analog slots from 30041 to 30071, each slot
                  // feeding the next analog channel index.
                  iMfoldIndx = 0;
                  iRegID = ModbusConvert.PlcAddressToZeroBasedAddress(30041);
                  iEndID = ModbusConvert.PlcAddressToZeroBasedAddress(30071);
                  for (iRegID = iRegID; iRegID <= iEndID; iRegID += 2) // This is a short address
                  {
                     Boolean bValue = false;
                     if (m_msgBuilder.ModbusMapVersion >= 138)
                     {
                        // Datalog mask Week 19/Feb/2018 
                        bValue = (arrShorts[iRegID + 1] & 1) == 1;
                     }
                     else
                     {
                        bValue = arrShorts[iRegID] != 0;
                     }
                     inputInfo = m_inputAnalogChannels[iMfoldIndx];
                     inputInfo.Enabled = bValue;
                     iMfoldIndx++;
                  }
                  break;
               case LorledorStarModbusMsgCommandID.GetDataTypes:
                  // Each two-register slot holds a type text. An unknown or non-selectable type
                  // forces the channel off and overrides the enable read earlier, which is why
                  // types must be read after enables.
                  iMfoldIndx = 0;
                  iRegID = ModbusConvert.PlcAddressToZeroBasedAddress(30009);
                  iEndID = ModbusConvert.PlcAddressToZeroBasedAddress(30015);
                  for (iRegID = iRegID; iRegID <= iEndID; iMfoldIndx++, iRegID += 2) // This is a short address
                  {
                     sData = ExpressConvert.ShortsToStr(arrShorts, iRegID, iRegID + 1);
                     inputInfo = m_inputSerialChannels[iMfoldIndx];
                     inputInfo.DataType = new DataType(sData);
                     if (inputInfo.DataType.Equals(DataTypes.None) || !inputInfo.DataType.IsSelectable())
                     {
                        inputInfo.Enabled = false;
                     }
                  }

                  iMfoldIndx = 0;
                  iRegID = ModbusConvert.PlcAddressToZeroBasedAddress(30041);
                  iEndID = ModbusConvert.PlcAddressToZeroBasedAddress(30071);
                  for (iRegID = iRegID; iRegID <= iEndID; iMfoldIndx++, iRegID += 2) // This is a short address
                  {
                     sData = ExpressConvert.ShortsToStr(arrShorts, iRegID, iRegID + 1);
                     inputInfo = m_inputAnalogChannels[iMfoldIndx];
                     inputInfo.DataType = new DataType(sData);
                     if (inputInfo.DataType.Equals(DataTypes.None) || !inputInfo.DataType.IsSelectable())
                     {
                        inputInfo.Enabled = false;
                     }
                  }
                  break;
               case LorledorStarModbusMsgCommandID.GetDataUnits:

                  // Trend channels carry no units; every other channel takes the unit text from
                  // its slot.
                  iMfoldIndx = 0;
                  iRegID = ModbusConvert.PlcAddressToZeroBasedAddress(30009);
                  iEndID = ModbusConvert.PlcAddressToZeroBasedAddress(30015);
                  for (iRegID = iRegID; iRegID <= iEndID; iRegID += 2) // This is a short address
                  {
                     inputInfo = m_inputSerialChannels[iMfoldIndx];
                     if (inputInfo.AggregateType.Equals(AggregateFunctionTypes.Trend))
                     {
                        inputInfo.Units = UnitTypes.None;
                     }
                     else
                     {
                        sData = ExpressConvert.ShortsToStr(arrShorts, iRegID, iRegID + 1);
                        inputInfo.Units = new Units(sData);
                     }
                     iMfoldIndx++;
                  }

                  iMfoldIndx = 0;
                  iRegID = ModbusConvert.PlcAddressToZeroBasedAddress(30041);
                  iEndID = ModbusConvert.PlcAddressToZeroBasedAddress(30071);
                  for (iRegID = iRegID; iRegID <= iEndID; iRegID += 2) // This is a short address
                  {
                     inputInfo = m_inputAnalogChannels[iMfoldIndx];
                     if (inputInfo.AggregateType.Equals(AggregateFunctionTypes.Trend))
                     {
                        inputInfo.Units = UnitTypes.None;
                     }
                     else
                     {
                        sData = ExpressConvert.ShortsToStr(arrShorts, iRegID, iRegID + 1);
                        inputInfo.Units = new Units(sData);
                     }
                     iMfoldIndx++;
                  }

                  // removes last position if zero (i.e. this indicates a standard shutoff)
                  if (m_colManifoldPositionSequence.Count > 0)
                  {
                     // The position list is final here. A trailing zero only ends the list, so it
                     // is removed to keep position 0 out of statuses and location mapping; for
                     // example, [3, 5, 7, 0] becomes [3, 5, 7].
                     iMfoldIndx = m_colManifoldPositionSequence.Count - 1;
                     if (m_colManifoldPositionSequence[iMfoldIndx] == 0) m_colManifoldPositionSequence.RemoveAt(iMfoldIndx);
                  }

                  // Runs once enables, types and units are known, so Starting statuses go only to
                  // channels that stayed enabled.
                  InitDataStatuses();
                  break;
            }

         }
         catch (Exception ex)
         {
            // Any exception is logged and the reply dropped; this handler queues no restart.
            DiagnosticServices.Log(ex);
         }
      }

      /// <summary>
      /// Handles a Running response
      /// </summary>
      /// <param name="sender">Event sender</param>
      /// <param name="e">Event arguments</param>

      private void OnResponseRunning(object sender, EventArgsDriverMsgResponse e)
      {
         LorledorStarModbusMsgCommandID commandID = LorledorStarModbusMsgCommandID.PumpStart;
         short[] reads_arrays = null;
         string msg = null;

         if (e == null) return;
         if (e.Message == null) return;
         if (e.Message.CommandSent == null) return;
         if (e.Message.CommandSent.Tag == null) return;

         try
         {
            DriverMsgTagRt msgTag = (DriverMsgTagRt)e.Message.CommandSent.Tag;
            if (e.Message is Instrumentation.Protocols.Modbus.DriverMsgResponseModbusReadRegs)
            {

               reads_arrays = ((Instrumentation.Protocols.Modbus.DriverMsgResponseModbusReadRegs)e.Message).ReadRegisters;
            }
            else
            {
               reads_arrays = null;
            }
                  

            switch ((LorledorStarModbusMsgCommandID)msgTag.CommandID)
            {
               case LorledorStarModbusMsgCommandID.InstrumentStart:
                  // Entering Running schedules a location read and the first serial-number check,
                  // which begins the poll cycle.
                  UpdateDriverState(DriverState.Running);
                  Log(true, false, Strings.LogDriverRTInstrumentStarted);
                  commandID = LorledorStarModbusMsgCommandID.GetLocationNumber;
                  QueueMessage(m_msgBuilder.BuildMessage(commandID), (int)commandID, 1000, 2, 500, m_delResponseRunning, m_delTimeoutRestart);
                  commandID = LorledorStarModbusMsgCommandID.GetSerialNumber;
                  QueueMessage(m_msgBuilder.BuildMessage(commandID), (int)commandID, 15000, 2, 500, m_delResponseRunning, m_delTimeoutRestart);
                  break;
               case LorledorStarModbusMsgCommandID.GetLocationNumber:
                  if (m_statusContact != null)
                  {
                     msg = Strings.DriverStatusSamplingFromManifoldPositionX;
                     // The first register is the current position, shown with two digits: 7
                     // appears as 07.
                     msg = String.Format(msg, reads_arrays[0].ToString("00"));
                     m_statusContact.DriverMessage = msg;
                     UpdateDriverStatus();
                  }
                  break;
               case LorledorStarModbusMsgCommandID.GetSerialNumber:
                  // The serial number is compared with the ID stored from device info. A different
                  // ID means another unit is attached, so the whole sequence restarts through
                  // Start.
                  if (m_statusContact.InstrumentID == ExpressConvert.ShortsToInt(reads_arrays[0], reads_arrays[1]))
                  {
                     commandID = LorledorStarModbusMsgCommandID.GetDeviceStatus;
                     QueueMessage(m_msgBuilder.BuildMessage(commandID), (int)commandID, 0, 2, 500, m_delResponseRunning, m_delTimeoutRestart);
                  }
                  else
                  {
                     Log(true, true, Strings.LogDriverRTNewInstrumentDetected);
                     Start();
                  }
                  break;
               case LorledorStarModbusMsgCommandID.GetDeviceStatus:
                  // With bit 0 clear, the driver raises a data-collection error, logs it and
                  // restarts through Start.
                  if ((reads_arrays[0] & 1) == 0)
                  {
                     m_statusContact.DataCollectionErrorOccurred = true;
                     m_statusContact.MeasurementErrorOccurred = false;
                     m_statusContact.ErrorMessages.Clear();
                     m_statusContact.ErrorMessages.Add(Strings.LogDriverRTInstrumentNotRunning);
                     UpdateDriverStatus();
                     Log(true, true, Strings.LogDriverRTInstrumentNotRunning);
                     Start();
                  }
                  else
                  {
                     // When the new-data bit (value 4) is set, GetData is queued with
                     // OnResponseData as its handler, followed by a fresh location read.
                     if ((reads_arrays[0] & 4) != 0)
                     {
                        DiagnosticServices.LogDebug(String.Format("Location {0} - New Data Flag set, retrieving latest record.", InstrumentContactConfig.LocationID));
                        commandID = LorledorStarModbusMsgCommandID.GetData;
                        QueueMessage(m_msgBuilder.BuildMessage(commandID), (int)commandID, 0, 2, 1000, m_delResponseData, m_delTimeoutRestart);

                        commandID = LorledorStarModbusMsgCommandID.GetLocationNumber;
                        QueueMessage(m_msgBuilder.BuildMessage(commandID), (int)commandID, 1000, 2, 500, m_delResponseRunning, m_delTimeoutRestart);
                        // A pending clock update stops the instrument, rewrites the clock using
                        // the same high/low tag hand-off as initialisation, saves it and starts
                        // again. The final start has no response handler, so OnResponseRunning
                        // does not re-enter its InstrumentStart case and queue a second poll
                        // chain.
                        if (m_bUpdateClock)
                        {
                           DiagnosticServices.LogInfo(String.Format("Location {0} - Attempting to update instrument clock.", InstrumentContactConfig.LocationID));
                           commandID = LorledorStarModbusMsgCommandID.InstrumentStop;
                           QueueMessage(m_msgBuilder.BuildMessage(commandID), (int)commandID, 0, 2, 500, m_delResponseStopping, m_delTimeoutRestart);

                           commandID = LorledorStarModbusMsgCommandID.SetClockHigh;
                           QueueMessage(m_msgBuilder.BuildMessage(commandID, (short)0), (int)commandID, 0, 2, 500, m_delResponseInit, m_delTimeoutRestart);

                           commandID = LorledorStarModbusMsgCommandID.SetClockLow;
                           QueueMessage(m_msgBuilder.BuildMessage(commandID, (short)0), (int)commandID, 0, 2, 500, null, m_delTimeoutRestart);

                           commandID = LorledorStarModbusMsgCommandID.SaveClock;
                           QueueMessage(m_msgBuilder.BuildMessage(commandID), (int)commandID, 0, 2, 500, m_delResponseInit, m_delTimeoutRestart);

                           commandID = LorledorStarModbusMsgCommandID.InstrumentStart;
                           QueueMessage(m_msgBuilder.BuildMessage(commandID), (int)commandID, 0, 2, 1000, null, m_delTimeoutRestart);
                        }
                     }

                     // Every status reply with bit 0 set queues the next serial check, so serial,
                     // status, serial repeats. The restart branch above queues none and ends the
                     // cycle.
                     commandID = LorledorStarModbusMsgCommandID.GetSerialNumber;
                     QueueMessage(m_msgBuilder.BuildMessage(commandID), (int)commandID, 15000, 2, 500, m_delResponseRunning, m_delTimeoutRestart);
                  }
                  break;
               default:
                  // Any other command ID that reaches this handler restarts the driver.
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
      /// Handles a DeviceInfo response
      /// </summary>
      /// <param name="sender">Event sender</param>
      /// <param name="e">Event arguments</param>
      private void OnResponseDeviceInfo(object sender, EventArgsDriverMsgResponse e)
      {
         ConfigInstrument modelInfo = null;
         DriverMsgResponseModbusReadRegs msgResponse = null;
         string sData = null;
         Units units = UnitTypes.None;
         float fFlow = 0;
         int iInstrumentID = 0;
         int iRegID  = 0;
         int iEndID = 0;

         // Without contact config there is nowhere to record the instrument, so the reply is
         // ignored.
         if (m_cfgContact == null || e == null) return;
         if (e.Message == null) return;

         try
         {
            // The cast expects a register-read reply. Any other type throws, is logged by the
            // catch below, and no init commands are queued.
            msgResponse = (DriverMsgResponseModbusReadRegs)e.Message;
            if (msgResponse.ReadRegisters == null) return;
            if (msgResponse.ReadRegisters.Length == 0) return;

            // The instrument ID is built from the registers at 40005 and 40006 and stored on the
            // status contact. The running loop later compares serial numbers against it.
            iRegID = ModbusConvert.PlcAddressToZeroBasedAddress(40005);
            iEndID = ModbusConvert.PlcAddressToZeroBasedAddress(40006);
            iInstrumentID = ExpressConvert.ShortsToInt(msgResponse.ReadRegisters[iRegID], msgResponse.ReadRegisters[iEndID]);
            
            this.m_statusContact.InstrumentID = iInstrumentID;

            iRegID = ModbusConvert.PlcAddressToZeroBasedAddress(40007);
            sData = ExpressConvert.ShortsToStr(msgResponse.ReadRegisters, iRegID, iRegID + 7);
            m_sProductName = sData.Trim();

            iRegID = ModbusConvert.PlcAddressToZeroBasedAddress(40015);
            sData = ExpressConvert.ShortsToStr(msgResponse.ReadRegisters, iRegID, iRegID + 7);
            m_sModelName = sData.Trim();

            iRegID = ModbusConvert.PlcAddressToZeroBasedAddress(40001);
            // The map version steers later decoding: from 138 it enables per-channel enables and
            // datalog masks, and from 141 the flow-unit text at 40041.
            m_msgBuilder.ModbusMapVersion = msgResponse.ReadRegisters[iRegID];

            fFlow = 0f; // intentional.  not supported by Manifold Controller
            m_fFlowRate = fFlow;

            // Flow units default to cubic feet per minute and are replaced only when the unit text
            // at 40041 is present and not blank after trimming.
            units = UnitTypes.CubicFeetPerMinute;
            if (m_msgBuilder.ModbusMapVersion >= 141)
            {
               iRegID = ModbusConvert.PlcAddressToZeroBasedAddress(40041);
               sData = ExpressConvert.ShortsToStr(msgResponse.ReadRegisters, iRegID, iRegID + 1);
               sData = sData.Trim();
               if (sData.Length > 0) units = new Units(sData);
            }

            // The identity check ignores case. The trimmed product must equal CONTROLLER and the
            // model must contain AMC, so a model of amc-2 passes but a product of CONTROLLER2
            // fails.
            if ((m_sProductName.ToUpper().Equals("CONTROLLER") == false) || 
                (m_sModelName.ToUpper().IndexOf("AMC") < 0))
            {
               m_statusContact.DataCollectionErrorOccurred = true;
               m_statusContact.MeasurementErrorOccurred = false;
               m_statusContact.DriverMessage = string.Empty;
               m_statusContact.ErrorMessages.Clear();
               m_statusContact.ErrorMessages.Add(Strings.DriverStatusNotAnAmcManifoldController);
               UpdateDriverStatus();
               Log(false, true, Strings.LogDriverRTInstrumentNotLorledorAmcManifoldController);

               // Restart and try again.
               OnTimeoutRestart(sender, null);
               return;
            }

            m_ManifoldController= true;

            // The instrument config is looked up by the reported ID and created when absent. If
            // adding it fails, the handler returns before SendInitCommands, so no init commands
            // are queued.
            modelInfo = InstrumentServices.Items[iInstrumentID];

            if (modelInfo == null)
            {
               modelInfo = new ConfigInstrument(iInstrumentID, m_sModelName, InstrumentServices.MakeName(m_sModelName), ConfigInstrument.NeverDownloadedDate, fFlow, units);
               if (modelInfo == null) return;

               if (!InstrumentServices.Items.Add(modelInfo))
               {
                  return;
               }
            }
            else if (modelInfo.FirmwareVersion != m_siFirmwareVersion)
            {
               // An existing entry only has its firmware version updated and saved when it
               // differs.
               modelInfo.FirmwareVersion = m_siFirmwareVersion;
               InstrumentServices.Update(modelInfo.InstrumentID);
            }

            UpdateDriverStatus();

            // Init commands are queued only after the identity check passes and the instrument
            // entry exists.
            SendInitCommands();
         }
         catch (Exception ex)
         {
            DiagnosticServices.Log(ex);
         }
      }

      /// <summary>
      /// Keeps track of an instrument and save data to database.
      /// </summary>
      protected override bool SaveData(short[] arrDataRegs, Boolean isBuffered, ref DataSetWriter writer, ref Boolean bufferDownload, ref DateTime dtTimeStamp)
      {
         DortaTra.DataStructures.DataSets.Status dataStatus = new DortaTra.DataStructures.DataSets.Status();
         double dResult = 0.0d;
         int iResult = 0;
         int iRegID = 0;
         int iManifold = 0;
         int iManifoldID = 0;
         int iEndID = 0;
         int iIndx = 0;
         ushort usINputBitField = 0;
         byte ucStatusBits = 0;
         Boolean bDataStatus = false;
         DataPoint dataPoint = new DataPoint();   

         // False means the record was not stored: missing config, unknown instrument or location,
         // or a live reading no newer than the last start. True means the record was stored, was
         // already present, or an exception was caught and logged.
         if ((m_cfgContact == null) || (m_statusContact == null))
         {
            return false;
         }

         try
         {

            if (InstrumentServices.Items.GetItemById(m_statusContact.InstrumentID) == null)
            {
               // Model Information was not found - don't log any data against the instrument
               return false;
            }

            // Get date time in the LORLEDOR-AMC specific format
            iRegID = ModbusConvert.PlcAddressToZeroBasedAddress(30001);
            // Registers 30001 and 30002 form the instrument timestamp, which goes back to the
            // caller through the ref parameter.
            iResult = ExpressConvert.ShortsToInt(arrDataRegs[iRegID], arrDataRegs[iRegID + 1]);
            dtTimeStamp = ExpressConvert.IntToDateTime(iResult);

            // -----------------------------------
            //    Get LORLEDOR-AMC Status bit settings
            // -----------------------------------
            // Get general instrument status.  This will be used to determine if values are valid or not.
            iRegID = ModbusConvert.PlcAddressToZeroBasedAddress(30007);
            // The cast keeps the low eight bits of the register after 30007.
            ucStatusBits = (byte)arrDataRegs[iRegID + 1]; // the second byte has the status bits in the new map

            iRegID = ModbusConvert.PlcAddressToZeroBasedAddress(30005);
            // The reported position comes from 30005 and 30006 and is turned into a location ID
            // through the driver's position parameters.
            iResult = ExpressConvert.ShortsToInt(arrDataRegs[iRegID], arrDataRegs[iRegID + 1]);

            // Location ID's can no longer be mapped to  Manifold ID.
            iManifold = GetPositionLocationID(iResult);

            // Masks 239 and 223 clear bits 4 and 5 before the status is built. For example, 53
            // (0x35) becomes 37 and then 5.
            ucStatusBits &= 239;
            ucStatusBits &= 223;

            dataStatus = new DortaTra.DataStructures.DataSets.Status(ucStatusBits);

            if (LocationServices.Items[iManifold] == null)
            {
               // This is only an issue when updating the Apex Application but this will prevent DataPoint Errors Aug/29/2013
               return false;
            }

            // This tests the writer's incoming location, before it is replaced with the mapped one
            // below.
            if (LocationServices.Items[writer.LocationID] == null)
            {
               // this only occurrs when accessing Location 0 which we can ignore.  causes thousands of errors Aug/28/2013
               return false;
            }

            // Added to Fix Issue Jul/24/2013
            writer.LocationID = iManifold;

            // sample time
            iRegID = ModbusConvert.PlcAddressToZeroBasedAddress(30003);
            // iEndID * 2 rounds the zero-based index down to even, so the sample time is read from
            // that even register and the one after it. An index of 2 or of 3 both read registers 2
            // and 3.
            iEndID = iRegID / 2;

            writer.DataType = DataTypes.SampleTime;
            writer.Units = m_inputSampleTime.Units;

            // The sample-time series is the duplicate test for the whole record. If a point
            // already exists at this timestamp, no channel is written and true is returned, so the
            // record counts as handled.
            if (writer.HasDataPoint(dtTimeStamp))
            {
               Log(false, false, string.Format(Strings.RTDuplicateDataPoint, dtTimeStamp.ToString()));
               return true;
            }
            else if (!isBuffered && m_LastUTCStartTimeStamp != null && m_LastUTCStartTimeStamp >= dtTimeStamp.ToUniversalTime())
            {
               // Live readings at or before the last start time are rejected; buffered records
               // skip this test.
               return false;
            }

            iResult = ExpressConvert.ShortsToInt(arrDataRegs[iEndID * 2], arrDataRegs[iEndID * 2 + 1]);
            dataPoint = new DataPoint(iResult, dtTimeStamp, dataStatus);
            writer.WriteDataPoint(dataPoint);

            // Analog Channel Data
            usINputBitField = ushort.MaxValue; //default to datalog enabled
            // Datalog mask Week 19/Feb/2018 
            if (m_msgBuilder.ModbusMapVersion >= 138)
            {
               // From map 138, each analog slot has a datalog bit in 30073, with bit 0 for the
               // first slot. Older maps keep all bits set, so every enabled channel writes a
               // value.
               iRegID = ModbusConvert.PlcAddressToZeroBasedAddress(30073);
               usINputBitField = (ushort) arrDataRegs[iRegID];
            }

            iIndx = 0;
            iRegID = ModbusConvert.PlcAddressToZeroBasedAddress(30041);
            iEndID = ModbusConvert.PlcAddressToZeroBasedAddress(30071);
            // The mask shifts right by one for every slot, enabled or not, which keeps bit n tied
            // to slot n. For example, mask 5 writes values for slots 0 and 2 and marks slot 1
            // Suspended with a sensor-failure message.
            for (iRegID = iRegID; iRegID <= iEndID; iRegID += 2)
            {
               bDataStatus = (usINputBitField & 1) == 1;
               usINputBitField = (ushort) ExpressConvert.ShiftRightInt(usINputBitField, 1);

               if (m_inputAnalogChannels[iIndx].Enabled)
               {
                  m_inputAnalogChannels[iIndx].CopySettingsTo(writer);

                  // The location is set after copying the channel settings, so the writer holds
                  // the mapped manifold location when it writes.
                  writer.LocationID = iManifold;

                  if (bDataStatus)
                  {
                     // Each value is decoded by joining the slot's two registers, swapping the
                     // words and reading the result as a float.
                     iResult = ExpressConvert.ShortsToInt(arrDataRegs[iRegID], arrDataRegs[iRegID + 1]);
                     iResult = ExpressConvert.SwapWords(iResult);
                     dResult = ExpressConvert.IntToFloat(iResult);
                     dataPoint = new DataPoint(dResult, dtTimeStamp, dataStatus);
                     writer.WriteDataPoint(dataPoint);
                  }
                  else
                  {
                     writer.WriteStatus(DataCollectionState.Suspended, Strings.DataCollectionErrorSensorFailure, dtTimeStamp);
                  }
               }
               iIndx++;
            }

            // Serial Port Data
            usINputBitField = ushort.MaxValue; //default to datalog enabled
                                               // Datalog mask Week 19/Feb/2018 
            if (m_msgBuilder.ModbusMapVersion >= 138)
            {
               // The serial slots use the datalog bits in 30074 in the same way, bit 0 for the
               // first serial channel.
               iRegID = ModbusConvert.PlcAddressToZeroBasedAddress(30074);
               usINputBitField = (ushort)arrDataRegs[iRegID];
            }

            iIndx = 0;
            iRegID = ModbusConvert.PlcAddressToZeroBasedAddress(30009);
            iEndID = ModbusConvert.PlcAddressToZeroBasedAddress(30015);
            for (iRegID = iRegID; iRegID <= iEndID; iRegID += 2)
            {
               bDataStatus = (usINputBitField & 1) == 1;
               usINputBitField = (ushort)ExpressConvert.ShiftRightInt(usINputBitField, 1);

               if (m_inputSerialChannels[iIndx].Enabled)
               {
                  m_inputSerialChannels[iIndx].CopySettingsTo(writer);


                  writer.LocationID = iManifold;

                  if (bDataStatus)
                  {
                     iResult = ExpressConvert.ShortsToInt(arrDataRegs[iRegID], arrDataRegs[iRegID + 1]);
                     iResult = ExpressConvert.SwapWords(iResult);
                     dResult = ExpressConvert.IntToFloat(iResult);
                     dataPoint = new DataPoint(dResult, dtTimeStamp, dataStatus);
                     writer.WriteDataPoint(dataPoint);
                  }
                  else
                  {
                     writer.WriteStatus(DataCollectionState.Suspended, Strings.DataCollectionErrorSensorFailure, dtTimeStamp);
                  }
               }
               iIndx++;
            }
         
         }
         catch (Exception ex)
         {
            // Errors during decoding are logged, and the method still returns true.
            DiagnosticServices.Log(ex);
         }
         return true;

      }

      /// <summary>
      /// Init datafield collection statuses
      /// </summary>
      protected override void InitDataStatuses()
      {
         DataSetWriter writer = null;
         DateTime dtTimeStamp = DateTime.Now;
         int iResult = 0;
         int iIndx = 0;
         int iPosition = 0;

         // One writer is reused for every status, so its DataSetsLastWrittenTo ends up covering
         // every data set touched here.
         writer = new DataSetWriter();
         writer.InstrumentContactID = this.m_statusContact.ContactID;
         writer.InstrumentID = m_statusContact.InstrumentID;
         writer.DataCollectionType = DataCollectionTypes.Continuous;
         writer.InstrumentChannel = 0;

         // The sorted set drops repeated positions, so a sequence such as 5, 3, 5 writes statuses
         // for 3 and then for 5, once each.
         Bribelio.Core.Collections.SortedSet<int> colLocationIDs = new Bribelio.Core.Collections.SortedSet<int>();
         colLocationIDs.AddRange(m_colManifoldPositionSequence);
         foreach(int iLocation in colLocationIDs)
         {
            iPosition = iLocation;
            // Statuses are filed under the mapped location, not the raw position, matching what
            // SaveData uses.
            iResult = GetPositionLocationID(iPosition);

            // sample time
            m_inputSampleTime.CopySettingsTo(writer);
            writer.LocationID = iResult;
            writer.WriteStatus(DataCollectionState.Starting, dtTimeStamp);

            // serial port channels
            for (iIndx = 0; iIndx <= (m_inputSerialChannels.Length - 1); iIndx++)
            {
               if (m_inputSerialChannels[iIndx].Enabled)
               {
                  m_inputSerialChannels[iIndx].CopySettingsTo(writer);
                  writer.LocationID = iResult;
                  writer.WriteStatus(DataCollectionState.Starting, dtTimeStamp);
               }
            }

            // analog channels
            for (iIndx = 0; iIndx <= (m_inputAnalogChannels.Length - 1); iIndx++)
            {
               if (m_inputAnalogChannels[iIndx].Enabled)
               {
                  m_inputAnalogChannels[iIndx].CopySettingsTo(writer);
                  writer.LocationID = iResult;
                  writer.WriteStatus(DataCollectionState.Starting, dtTimeStamp);
               }
            }
         }

         // remove invalid statuses
         DataSetServices.ResetInstrumentContactStatusesNotIn(m_cfgContact.ContactID, writer.DataSetsLastWrittenTo);
         // Runs after statuses are reset against the data sets this writer touched, so the alarm
         // state reflects only the positions and channels set up above.
         UpdateInstrumentAlarmStatus();
      }

      /// <summary>
      /// Handles a driver msg sent to the driver for processing.
      /// 
      /// Override this to handle only messages you can process, 
      /// and call base.OnDriverMsg to queue the base message set.
      /// </summary>
      /// <param name="msg">The message object to process</param>
      /// <returns>true if message processed</returns>
      public override bool HandleMessage(DriverMsg msg)
      {
         if (msg == null)
         {
            return false;
         }

         // Modbus exception replies are passed to OnTimeout as a timeout of the command that was
         // sent, so they follow the timeout path. Every other message goes to the base handler.
         if (msg is DriverMsgResponseModbusException)
         {
            DriverMsgResponseModbusException exceptionMsg = (DriverMsgResponseModbusException)msg;

            OnTimeout(new DriverMsgTimeout(msg.DriverID, msg.Tag, exceptionMsg.CommandSent));
            return true;
         }
         else
         {
            return base.HandleMessage(msg);
         }
      }

      /// <summary>
      /// Sends a driver msg, building it first if necessary.
      /// </summary>
      /// <param name="msg">The message</param>
      /// <returns>true if sent successfully</returns>
      protected override bool SendMessage(DriverMsg msg)
      {
         DriverMsgTagRt tag = null;
         if (msg == null)
         {
            return false;
         }

         // A message without a tag has no command ID to identify it by, so it is not sent.
         if (msg.Tag == null)
         {
            return false;
         }

         try
         {
            tag = (DriverMsgTagRt)msg.Tag;

            switch ((LorledorStarModbusMsgCommandID)tag.CommandID)
            {
               // The current time is read once at send time and kept in the tag. The high word
               // (index 1 of IntToShorts) is written now, and the SetClockHigh reply passes the
               // tag on for the low word.
               case LorledorStarModbusMsgCommandID.SetClockHigh:
                  DriverMsgCommandModbusWriteReg msgClk = (DriverMsgCommandModbusWriteReg)msg;
                  tag.Tag = (object)ExpressConvert.DateTimeToInt(DateTime.Now);
                  msgClk.WriteValue = ExpressConvert.IntToShorts((int)tag.Tag)[1];
                  break;
               // The low word (index 0) comes from the tag copied over by OnResponseInit, not from
               // a fresh clock read.
               case LorledorStarModbusMsgCommandID.SetClockLow:
                  ((DriverMsgCommandModbusWriteReg)msg).WriteValue = ExpressConvert.IntToShorts((int)tag.Tag)[0];
                  break;
            }
         }
         catch (Exception ex)
         {
            // A failed cast or missing tag value is logged, and the message is still sent with
            // whatever value it already held.
            DiagnosticServices.Log(ex);
         }

         return base.SendMessage(msg);
      }

      /// <summary>
      /// Override to map location offset not based on 0
      /// </summary>
      /// <param name="iPosition">LORLEDOR location number</param>
      /// <returns>ID to use for the location from 1 to 80.</returns>
      protected override int GetPositionLocationID(int iPosition)
      {
         string sKey = null;
         int iLocationID = iPosition;

         // With no driver config, each position maps to itself.
         if (m_cfgDriver == null) return iLocationID;

         // The format pads the position to two digits, so position 7 looks up the key
         // position_07_location.
         sKey = String.Format(ParamPositionLocationFormatKey, iPosition);
         sKey = m_cfgDriver.Parameters.get_Param(sKey);
         // An empty parameter keeps the position as the ID; a non-numeric value makes int.TryParse
         // set the ID to 0.
         if (sKey.Length > 0)
         {
            int.TryParse(sKey, out iLocationID);
         }

         return iLocationID;
      }

      #endregion "Methods"
   }
}
