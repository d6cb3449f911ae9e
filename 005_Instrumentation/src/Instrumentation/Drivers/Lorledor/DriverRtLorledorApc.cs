/*
 * Runtime Modbus driver for a particle counter. Start queues a device-info read, and
 * OnResponseDeviceInfo records the instrument's identity, flow rate, register-map and firmware
 * versions, updates the instrument database record and then calls SendInitCommands to queue the
 * configuration sequence that ends with InstrumentStart. Responses are routed through the handler
 * delegates bound in the constructor: OnResponseInit maps channel data types from the GetDataTypes
 * read, and OnResponseRunning drives the status-polling loop that queues GetData. SendMessage
 * stamps the clock registers when they are sent, and SaveData turns one record's registers into
 * sample-time, volume, particle, mass, summation and analog data points. These steps share the
 * base-class fields for product name, model name, firmware version and the one-second recording
 * flag.
 */
using System;
using System.Text;
using DortaTra.Instrumentation.Drivers;
using DortaTra.DataStructures.Instrumentation.Drivers;
using Instrumentation.Protocols.Lorledor;
using DortaTra.Database.Instrumentation.Devices;
using DortaTra.DataStructures.Instrumentation.Devices;
using DortaTra.Core;
using DortaTra.DataStructures.DataSets;
using DortaTra.DataStructures.Locations;
using Instrumentation.Protocols.Modbus;
using Logging;
using DortaTra.Database.DataSets;
using Deployment;
using DortaTra.Database.Properties;
using DortaTra.Database;
using DortaTra.Database.Instrumentation;
using DortaTra.Database.Locations;

namespace Instrumentation.Drivers.Lorledor
{
/// <summary>
/// Extends the Modbus runtime driver with this counter's register map; the base class owns the
/// message queue, retry and timeout handling and calls back through the handler delegates assigned
/// in the constructor.
/// </summary>
public class DriverRtLorledorApc : DriverRtModbus
{
	/// <summary>
	/// Driver parameter read in SendInitCommands and split into the hold-time high and low
	/// registers; when one-second recording is on, ParamHoldTimeDefault is sent and stored instead
	/// of the configured value.
	/// </summary>
	public const String ParamHoldTimeKey = "hold_time";
	public const int ParamHoldTimeDefault = 0;
	public const int ParamHoldTimeMin = 0;
	public const int ParamHoldTimeMax = 86399;

	/// <summary>
	/// Driver parameter for the sample time. Besides being written to the instrument, m_SampleTime
	/// paces the status poll in OnResponseRunning at half the sample time in milliseconds, so 60
	/// gives a poll about every 30000 ms; one-second recording forces it to 1.
	/// </summary>
	public const String ParamSampleTimeKey = "sample_time";
	public const int ParamSampleTimeDefault = 60;
	public const int ParamSampleTimeMin = 10;
	public const int ParamSampleTimeMax = 86399;
	
	/// <summary>
	/// Stored in the driver parameters as its integer value; GetFlowRate turns it into 0.1 or 1.0
	/// and GetName into a label, while the _End member and any other value fall to the default
	/// branch of both (0 and "Unknown Flow Rate").
	/// </summary>
	public enum RemoteCEMSFlowRate
	{
		RemoteCEMSFlowRate_10 = 0,
		RemoteCEMSFlowRate_100,
		RemoteCEMSFlowRate_End
	}
	/// <summary>
	/// Read in OnResponseDeviceInfo only when the model name equals "REMOTE CEMS"; a missing or
	/// non-numeric value leaves the flow rate at 0 because the parse failure is swallowed.
	/// </summary>
	public const String ParamRemoteCEMSFlowRateKey = "remote_cems_flow_rate";
	public const int ParamRemoteCEMSFlowRateDefault = (int)RemoteCEMSFlowRate.RemoteCEMSFlowRate_10;
	
	/// <summary>
	/// Each member selects the particle sizes given to the two inputs in remote-CEMS mode;
	/// GetChannelSizes holds the mapping and returns 0 and 0 for _End or any unknown value.
	/// </summary>
	public enum RemoteCEMSChanSize
	{
		RemoteCEMSChanSize_0_2_and_0_3 = 0,
		RemoteCEMSChanSize_0_3_and_0_5,
		RemoteCEMSChanSize_0_5_and_5_0,
		RemoteCEMSChanSize_End
	}
	/// <summary>
	/// Parsed in OnResponseInit while mapping channels 0 and 1 in remote-CEMS mode; a parse failure
	/// skips GetChannelSizes, so both sizes stay 0.
	/// </summary>
	public const String ParamRemoteCEMSChanSizeKey = "remote_cems_chan_size";
	public const int ParamRemoteCEMSChanSizeDefault = (int)RemoteCEMSChanSize.RemoteCEMSChanSize_0_2_and_0_3;
	
	/// <summary>
	/// Parsed in Start with Byte.Parse and Convert.ToBoolean: "0" gives false, any other byte value
	/// gives true, an empty string gives false, and a non-numeric string throws out of Start.
	/// </summary>
	public const String ParamPortableEnableKey = "portable_enable";
	public const byte ParamPortableEnableDefault = 0;

	/// <summary>
	/// Parsed the same way as portable_enable; OnResponseDeviceInfo may still clear the resulting
	/// flag when the model or register map cannot do one-second updates.
	/// </summary>
	public const String ParamOneSecDataUpdateKey = "one_sec_data_update";
	public const byte ParamOneSecDataUpdateDefault = 0;

	/// <summary>
	/// Firmware number compared against the register-40004 value in two places:
	/// IsOneSecondDataUpdateEnabled uses it to gate one-second mode for some models, and
	/// OnResponseDeviceInfo uses it when deciding the location-number ordering.
	/// </summary>
	public const int FIRMWARE_VERSION_WITH_FIXED_LOCATION_BUG = 470;

	/// <summary>
	/// When true, SendInitCommands queues SetLocationNumber after SaveAll instead of before it.
	/// Start sets it to true, and OnResponseDeviceInfo clears it for model names containing
	/// "remote" that do not end in "p".
	/// </summary>
	private bool m_ApplyLocationNumberWorkaround = true;

    /// <summary>
    /// Binds every handler delegate that the base class invokes, so responses and timeouts for
    /// messages queued in this class land on the methods below; these fields must be set before
    /// Start queues anything.
    /// </summary>
    public DriverRtLorledorApc()
        : base()
    {
        m_delResponseInit = new ResponseHandler(OnResponseInit);
        m_delResponseRunning = new ResponseHandler(OnResponseRunning);
        m_delResponseStopping = new ResponseHandler(OnResponseStopping);
        m_delResponseDeviceInfo = new ResponseHandler(OnResponseDeviceInfo);
        m_delResponseData = new ResponseHandler(OnResponseData);
        m_delTimeoutRestart = new TimeoutHandler(OnTimeoutRestart);
        m_delTimeoutStop = new TimeoutHandler(OnTimeoutStop);
        m_delResponseDataBuffer = new ResponseHandler(OnResponseDataBuffer);
        m_delResponseBufferDownload = new ResponseHandler(OnResponseBufferDownload);
    }
	
	/// <summary>
	/// Returns true as soon as the device-info read is queued, before the instrument has answered;
	/// the rest of initialisation continues in OnResponseDeviceInfo. OnResponseRunning also calls
	/// Start to re-initialise after an unexpected serial number, a stopped instrument or an
	/// unrecognised command.
	/// </summary>
	public override bool Start()
	{
		LorledorStarModbusMsgCommandID  msgCmdID;
		
		if (m_cfgDriver == null || m_cfgContact == null || m_msgBuilder == null)
			return false;
		
		if (!base.Start())
			return false;
		
		// Example: a stored value of "1" turns portable usage on, which later makes
		// OnResponseDeviceInfo take the location from the instrument and makes SendInitCommands
		// skip writing location names.
		string paramPortableEnable = m_cfgDriver.Parameters.get_Param(ParamPortableEnableKey);
		if (paramPortableEnable.Length > 0)
			m_PortableUsage = Convert.ToBoolean(Byte.Parse(paramPortableEnable));
		else
			m_PortableUsage = false;
		
		string paramOneSecDataUpdate = m_cfgDriver.Parameters.get_Param(ParamOneSecDataUpdateKey);
		if (paramOneSecDataUpdate.Length > 0)
            m_OneSecondDataRecording = Convert.ToBoolean(Byte.Parse(paramOneSecDataUpdate));
		else
            m_OneSecondDataRecording = false;

        // Reset on every start so that the decision made in OnResponseDeviceInfo for the newly
        // read model and firmware begins from true.
        m_ApplyLocationNumberWorkaround = true;
        
		// The device-info response goes to OnResponseDeviceInfo, and a timeout goes to
		// OnTimeoutRestart; this is the single entry point of the initialisation chain.
		msgCmdID = LorledorStarModbusMsgCommandID.GetDeviceInfo;
		QueueMessage((DriverMsg)m_msgBuilder.BuildMessage(msgCmdID),
		             (int)msgCmdID, 0, MaxRetries, TimeoutMedium/2,
		             m_delResponseDeviceInfo, m_delTimeoutRestart);
		
		return true;
	}
	
	/// <summary>
	/// Placed at the front of the queue with no response handler, so a successful reply triggers no
	/// callback here and only a timeout reaches the restart handler.
	/// </summary>
	public override void StartValidating()
    {
        LorledorStarModbusMsgCommandID msgCmdID;

        msgCmdID = LorledorStarModbusMsgCommandID.InstrumentStartValidating;
        QueueMessageToFront(m_msgBuilder.BuildMessage(msgCmdID),
        				    (int)msgCmdID, 0, MaxRetries, TimeoutMedium,
        				    null, m_delTimeoutRestart);
    }

    /// <summary>
    /// Mirrors StartValidating with the stop command and the same front-of-queue, timeout-only
    /// handling.
    /// </summary>
    public override void StopValidating()
    {
        LorledorStarModbusMsgCommandID msgCmdID;

        msgCmdID = LorledorStarModbusMsgCommandID.InstrumentStopValidating;
        QueueMessageToFront(m_msgBuilder.BuildMessage(msgCmdID),
        				    (int)msgCmdID, 0, MaxRetries, TimeoutMedium,
        				    null, m_delTimeoutRestart);
    }

    /// <summary>
    /// Queues the whole configuration sequence in the order the instrument should receive it:
    /// remote mode, stop, reads of data enables, types and units, clock, initial delay, hold and
    /// sample times, location names and number, SaveAll, location read-back, data index, optional
    /// buffer download, one-second toggle, and finally InstrumentStart. Reads with
    /// m_delResponseInit set are answered in OnResponseInit. It depends on OnResponseDeviceInfo
    /// having already set the product name, model name, map version, firmware version and
    /// buffer-record count.
    /// </summary>
    private void SendInitCommands()
	{
        LorledorStarModbusMsgCommandID  msgCmdID;
        DriverMsgCommandModbusWriteReg msgCmdModbusWriteReg = null;
        string  param;
        int     i;
        int     channelLocationNum;
        short   value;

		if (m_cfgDriver == null || m_cfgContact == null || m_msgBuilder == null)
			return;
		
		// Remote mode comes first so that the stop, configuration writes and start that follow
		// reach the instrument while it is under remote control.
		msgCmdID = LorledorStarModbusMsgCommandID.SetModeRemote;
		QueueMessage((DriverMsg)m_msgBuilder.BuildMessage(msgCmdID),
        			 (int)msgCmdID, 0, MaxRetries, TimeoutMedium, m_delResponseInit,
        			 m_delTimeoutRestart);

		// The instrument is stopped before its settings are changed; InstrumentStart at the end of
		// this method resumes sampling.
		msgCmdID = LorledorStarModbusMsgCommandID.InstrumentStop; 
		QueueMessage((DriverMsg)m_msgBuilder.BuildMessage(msgCmdID),
        			 (int)msgCmdID, TimeoutMedium, MaxRetries, TimeoutMedium,
        			 null, m_delTimeoutRestart);

        // The GetDataTypes reply is the one OnResponseInit decodes into channel types; enables and
        // units are read in the same run.
        msgCmdID = LorledorStarModbusMsgCommandID.GetDataEnables; 
        QueueMessage((DriverMsg)m_msgBuilder.BuildMessage(msgCmdID),
        			 (int)msgCmdID, TimeoutMedium/2, MaxRetries, TimeoutMedium/2, m_delResponseInit,
        			 m_delTimeoutRestart);

        msgCmdID = LorledorStarModbusMsgCommandID.GetDataTypes; 
        QueueMessage((DriverMsg)m_msgBuilder.BuildMessage(msgCmdID),
        			 (int)msgCmdID, 0, MaxRetries, TimeoutMedium/2, m_delResponseInit,
        			 m_delTimeoutRestart);
		
        msgCmdID = LorledorStarModbusMsgCommandID.GetDataUnits; 
        QueueMessage((DriverMsg)m_msgBuilder.BuildMessage(msgCmdID),
        			 (int)msgCmdID, 0, MaxRetries, TimeoutMedium/2, m_delResponseInit,
			         m_delTimeoutRestart);
		
        // Queued with 0 as a placeholder; SendMessage replaces it, at send time, with the high
        // half of the current time converted by DateTimeToInt.
        msgCmdID = LorledorStarModbusMsgCommandID.SetClockHigh; 
        QueueMessage((DriverMsg)m_msgBuilder.BuildMessage(msgCmdID, (short)0),
        			 (int)msgCmdID, 0, MaxRetries, TimeoutMedium/2, m_delResponseInit,
			         m_delTimeoutRestart);

        // SendMessage overwrites this zero with the low half of the integer held in the message
        // tag's Tag field before it goes out.
        msgCmdID = LorledorStarModbusMsgCommandID.SetClockLow; 
        QueueMessage((DriverMsg)m_msgBuilder.BuildMessage(msgCmdID, (short)0),
        			 (int)msgCmdID, 0, MaxRetries, TimeoutMedium/2, null,
			         m_delTimeoutRestart);
		
        msgCmdID = LorledorStarModbusMsgCommandID.SaveClock;
        QueueMessage((DriverMsg)m_msgBuilder.BuildMessage(msgCmdID),
        			 (int)msgCmdID, 0, MaxRetries, TimeoutMedium/2, m_delResponseInit,
			         m_delTimeoutRestart);

        // Both initial-delay registers are written as 0.
        msgCmdID = LorledorStarModbusMsgCommandID.SetInitialDelayHigh; 
        QueueMessage((DriverMsg)m_msgBuilder.BuildMessage(msgCmdID, (short)0),
        			 (int)msgCmdID, 0, MaxRetries, TimeoutMedium/2, null,
			         m_delTimeoutRestart);

        msgCmdID = LorledorStarModbusMsgCommandID.SetInitialDelayLow; 
        QueueMessage((DriverMsg)m_msgBuilder.BuildMessage(msgCmdID, (short)0),
        			 (int)msgCmdID, 0, MaxRetries, TimeoutMedium/2, null,
			         m_delTimeoutRestart);
        
        // When one-second recording is off, int.Parse runs outside any try block, so a missing or
        // non-numeric hold_time throws here and the exception ends SendInitCommands before
        // anything after this point is queued.
        param = m_cfgDriver.Parameters.get_Param(ParamHoldTimeKey);
		m_HoldTime = m_OneSecondDataRecording ? ParamHoldTimeDefault : int.Parse(param);
        
        msgCmdID = LorledorStarModbusMsgCommandID.SetHoldTimeHigh;
        value = 0;
        try
        {
        	// Element 1 of IntToShorts goes to the High register and element 0 to the Low register
        	// below. Eval.IIf is a method call, so both branches are evaluated before the choice
        	// is made, and the try block absorbs a parse failure in either mode.
        	value = Eval.IIf(m_OneSecondDataRecording, (short)ParamHoldTimeDefault, ExpressConvert.IntToShorts(int.Parse(param))[1]);
        }
        catch {}
        QueueMessage((DriverMsg)m_msgBuilder.BuildMessage(msgCmdID, value),
        			 (int)msgCmdID, 0, MaxRetries, TimeoutMedium/2, null,
			         m_delTimeoutRestart);

        msgCmdID = LorledorStarModbusMsgCommandID.SetHoldTimeLow;
        try
        {
        	// Same split as above, taking element 0 of the configured hold time for the Low
        	// register, or ParamHoldTimeDefault in one-second mode.
        	value = Eval.IIf(m_OneSecondDataRecording, (short)ParamHoldTimeDefault, ExpressConvert.IntToShorts(int.Parse(param))[0]);
        }
        catch {}
        QueueMessage((DriverMsg)m_msgBuilder.BuildMessage(msgCmdID, value),
        			 (int)msgCmdID, 0, MaxRetries, TimeoutMedium/2, null,
			         m_delTimeoutRestart);

        param = m_cfgDriver.Parameters.get_Param(ParamSampleTimeKey);
        // In one-second mode the stored sample time is 1 and the registers below receive 0 (high)
        // and 1 (low); otherwise the configured value is parsed and split with the same element 1
        // and element 0 rule as the hold time.
        m_SampleTime = Eval.IIf(m_OneSecondDataRecording, 1, int.Parse(param));
        
        value = 0;
        try
        {
        	// value is reset to 0 first, so a parse failure sends 0 to the high register.
        	value = Eval.IIf(m_OneSecondDataRecording, (short)0, ExpressConvert.IntToShorts(int.Parse(param))[1]);
        }
        catch {}
        msgCmdID = LorledorStarModbusMsgCommandID.SetSampleTimeHigh; 
        QueueMessage((DriverMsg)m_msgBuilder.BuildMessage(msgCmdID, value),
        			 (int)msgCmdID, 0, MaxRetries, TimeoutMedium/2, null,
			         m_delTimeoutRestart);

        try
        {
        	// In one-second mode the low register receives 1, which together with the 0 high
        	// register gives a sample time of 1.
        	value = Eval.IIf(m_OneSecondDataRecording, (short)1, ExpressConvert.IntToShorts(int.Parse(param))[0]);
        }
        catch {}
        msgCmdID = LorledorStarModbusMsgCommandID.SetSampleTimeLow; 
        QueueMessage((DriverMsg)m_msgBuilder.BuildMessage(msgCmdID, value),
        			 (int)msgCmdID, 0, MaxRetries, TimeoutMedium/2, null,
			         m_delTimeoutRestart);

        // Location names are written only when the register map is at least 138 and the location
        // ID is at most 200; m_bHasLocNames is cleared here before the name count is read back
        // through OnResponseInit.
        m_bHasLocNames = false;
        if (m_msgBuilder.ModbusMapVersion >= 138 && m_cfgContact.LocationID <= 200)
        {
	        msgCmdID = LorledorStarModbusMsgCommandID.GetLocationNameCount; 
	        QueueMessage((DriverMsg)m_msgBuilder.BuildMessage(msgCmdID),
	        			 (int)msgCmdID, 0, MaxRetries, TimeoutMedium/2,
	        			 m_delResponseInit, m_delTimeoutRestart);
	
	        // Each location owns four name registers of two characters each, or two registers when
	        // OnResponseDeviceInfo found the halved-names bit (0x0008 in register 40050, map 148
	        // or later).
	        channelLocationNum = 4;
	        if (m_bAreLocationNamesHalved)
				channelLocationNum = channelLocationNum / 2; 
	
	        msgCmdID = LorledorStarModbusMsgCommandID.SetLocationName; 
	        
	        //set the location name
	        ConfigLocation cfgLoc = LocationServices.Items[m_cfgContact.LocationID];
	        // Example: LocationID 3 with four registers per location gives offset 8, so the name
	        // goes to registers 40208 to 40211; with halved names the offset is 4 and the
	        // registers are 40204 and 40205.
	        int locationOffset = (m_cfgContact.LocationID - 1) * channelLocationNum;
	        
	        //do not send the location name for portables.
	        //The instrument will store the string as "Location 71 Ch0"
	        //All readings taken with a portable are assigned to location 71
	        if (cfgLoc != null && !m_PortableUsage)
	        {
	        	for (i = 0; i <= channelLocationNum-1; i++)
		        {
	        		int version;
	        		// An unparseable firmware string leaves version at 0, which never matches the
	        		// 250 needed for the byte swap below.
	        		int.TryParse(m_siFirmwareVersion, out version);
					
					// Register i carries the characters at positions i*2 and i*2+1 of the
					// location's short name, as passed to StrToShorts.
					value = ExpressConvert.StrToShorts(cfgLoc.NameShort, i*2, i*2+1)[0];
					
					//Fix for Solair Portables (85030P): the ASCII values are encoded in big endian format (SwapBytes). In order to
					//display it properly, they need to be converted to Little Endian.
					if (m_sProductName.Equals("APC") || m_sProductName.Equals("PARTICLE"))
					{
						if (m_sModelName.ToLower().IndexOf("solair") >= 0)
						{
	                       	// The swap applies only to product APC or PARTICLE, a model name
	                       	// containing the tested substring, firmware 250 and register map 138
	                       	// together.
	                       	if (250 == version && 138 == m_msgBuilder.ModbusMapVersion)
	                       	{
								value = ExpressConvert.SwapBytes(value);
	                       	}
						}
					}
					
		        	// Written with a raw write-register command at address 40200+i+offset, but
		        	// queued under the SetLocationName command ID so that handlers and SendMessage
		        	// see it as that command.
		        	msgCmdModbusWriteReg = new DriverMsgCommandModbusWriteReg (DriverID, 
				                                                               null,
				    															Convert.ToInt16(m_msgBuilder.DeviceAddress),
				    															(40200+i+locationOffset),
				    															value);
			        QueueMessage((DriverMsg)msgCmdModbusWriteReg,
			        			(int)msgCmdID, 0, MaxRetries, TimeoutMedium/2, null,
				        		m_delTimeoutRestart);
		        }
	        }
        }

        // Without the workaround, the location number is written before SaveAll and is saved with
        // the other settings.
        if (!m_ApplyLocationNumberWorkaround)
        {
	        msgCmdID = LorledorStarModbusMsgCommandID.SetLocationNumber; 
	        QueueMessage((DriverMsg)m_msgBuilder.BuildMessage(msgCmdID, Convert.ToInt16(m_cfgContact.LocationID)),
	        			 (int)msgCmdID, 0, MaxRetries, TimeoutMedium/2, null,
		        		 m_delTimeoutRestart);
        }
        
        // Saves the settings queued above; with the workaround on, the location number is written
        // only after this step.
        msgCmdID = LorledorStarModbusMsgCommandID.SaveAll; 
        QueueMessage((DriverMsg)m_msgBuilder.BuildMessage(msgCmdID),
        			 (int)msgCmdID, 0, MaxRetries, TimeoutMedium/2, null,
			         m_delTimeoutRestart);
        
        // With the workaround on, the location number follows SaveAll; the comment in
        // IsOneSecondDataUpdateEnabled describes the firmware behaviour around the location
        // number.
        if (m_ApplyLocationNumberWorkaround)
        {
	        msgCmdID = LorledorStarModbusMsgCommandID.SetLocationNumber; 
	        QueueMessage((DriverMsg)m_msgBuilder.BuildMessage(msgCmdID, Convert.ToInt16(m_cfgContact.LocationID)),
	        			 (int)msgCmdID, 0, MaxRetries, TimeoutMedium/2, null,
		        		 m_delTimeoutRestart);
        }
        
        //get the location of instrument if NOT portable.  instruments re-programmed via the Panel can
        //inadvertently change the location to 0 which DortaTra will not accept.
        if (!m_PortableUsage)
        {
	        // The read-back goes to OnResponseInit; portable instruments skip it because their
	        // location is taken from register 40026 in OnResponseDeviceInfo.
	        msgCmdID = LorledorStarModbusMsgCommandID.GetLocationNumber; 
	        QueueMessage((DriverMsg)m_msgBuilder.BuildMessage(msgCmdID),
	        			 (int)msgCmdID, 0, MaxRetries, TimeoutMedium/2, m_delResponseInit,
	        			 m_delTimeoutRestart);
        }
        
        // The record index is reset to -1 and written to the instrument in the same step.
        m_RecordIndex = -1;
        msgCmdID = LorledorStarModbusMsgCommandID.SetDataIndex; 
        QueueMessage((DriverMsg)m_msgBuilder.BuildMessage(msgCmdID, m_RecordIndex),
					 (int)msgCmdID, TimeoutMedium/2, MaxRetries, TimeoutMedium/2, null,
			         m_delTimeoutRestart);
        
        //do download of historical data
		if (m_NumberOfBufferRecords > 0 && m_cfgContact.DataBufferDownloadEnabled && !m_OneSecondDataRecording)
		{
	        msgCmdID = LorledorStarModbusMsgCommandID.GetData; 
	        QueueMessage((DriverMsg)m_msgBuilder.BuildMessage(msgCmdID),
	        			 (int)msgCmdID, 0, MaxRetries, TimeoutMedium,
	        			 m_delResponseBufferDownload, m_delTimeoutRestart);
		}
		
		// Enable or disable is sent only to models that IsOneSecondDataUpdateEnabled accepts, and
		// neither is sent to any other model. Both have a null timeout handler, so a timeout on
		// them does not restart the driver.
		if (m_OneSecondDataRecording && IsOneSecondDataUpdateEnabled())
		{
	        msgCmdID = LorledorStarModbusMsgCommandID.EnableOneSecondDataUpdate; 
	        QueueMessage((DriverMsg)m_msgBuilder.BuildMessage(msgCmdID),
	        			 (int)msgCmdID, 0, MaxRetries, TimeoutMedium/2, null,
			         null);
		}
		else if (!m_OneSecondDataRecording && IsOneSecondDataUpdateEnabled())
		{
	        msgCmdID = LorledorStarModbusMsgCommandID.DisableOneSecondDataUpdate; 
	        QueueMessage((DriverMsg)m_msgBuilder.BuildMessage(msgCmdID),
	        			 (int)msgCmdID, 0, MaxRetries, TimeoutMedium/2, null,
			         null);
		}

        // Last in the sequence; its reply enters OnResponseRunning, which switches the driver to
        // Running and starts the polling loop.
        msgCmdID = LorledorStarModbusMsgCommandID.InstrumentStart; 
        QueueMessage((DriverMsg)m_msgBuilder.BuildMessage(msgCmdID),
        			 (int)msgCmdID, 0, MaxRetries, TimeoutMedium,
        			 m_delResponseRunning, m_delTimeoutRestart);
	}

	/// <summary>
	/// Checks its rules in order and returns true at the first match; a firmware string that does
	/// not parse counts as 0 and fails every version-gated rule. The model-name tests are
	/// case-insensitive substring tests, so the "nc" rule accepts any model name containing those
	/// two letters.
	/// </summary>
	private bool IsOneSecondDataUpdateEnabled()
	{
		int siFirmwareVersion = 0;
		Int32.TryParse(m_siFirmwareVersion, out siFirmwareVersion);

		// No firmware minimum applies to these two model-name rules.
		if (m_sModelName.ToLower().IndexOf("nanocount") >= 0 || m_sModelName.ToLower().IndexOf("nc") >= 0)
			return true;

		if (m_sModelName.ToLower().IndexOf("remote 1104ld") >= 0 &&
		    siFirmwareVersion >= 131)
			return true;
			
		if (m_sModelName.ToLower().Equals("remote lpc 1.5") && siFirmwareVersion >= 200)
			return true;

        //For Solairs and Handhelds, firmware version 25.* and beyond supports 1 second
        //updates but a bug in the instrument firwmare causes the location # to default to 0
        //at 1 second data update mode. The firmware needs to come out of the 1 second data
        //update mode but wait after record 0 is replaced by record 1 (and so forth) to set 
        //the location number.
        if (m_sModelName.ToLower().IndexOf("solair") >= 0 ||
            m_sModelName.ToLower().IndexOf("handheld") >= 0)
        {
            if (siFirmwareVersion >= DriverRtLorledorApc.FIRMWARE_VERSION_WITH_FIXED_LOCATION_BUG)
                return true;
        }

        // Model names containing "remote" and ending in "p" qualify once firmware reaches
        // FIRMWARE_VERSION_WITH_FIXED_LOCATION_BUG.
        if (m_sModelName.ToLower().IndexOf("remote") >= 0 &&
            m_sModelName.ToLower().EndsWith("p") &&
            siFirmwareVersion >= DriverRtLorledorApc.FIRMWARE_VERSION_WITH_FIXED_LOCATION_BUG)
            return true;
				
		// Deployment setting in the form "model,minFirmware;model,minFirmware". Example:
		// "alpha,120;beta,300" accepts a model name containing "alpha" at firmware 120 or later,
		// or one containing "beta" at 300 or later.
		String paramOneSecDataUpdateSupportedModels = DeploymentServices.OneSecondDataUpdateSupportedModels;
		if (paramOneSecDataUpdateSupportedModels != null &&
		    paramOneSecDataUpdateSupportedModels.Length > 0)
		{
			// Entries without a comma, including the empty entry left by a trailing semicolon,
			// split into fewer than two parts and are skipped.
			foreach (String model in paramOneSecDataUpdateSupportedModels.Split(Convert.ToChar(";")))
			{
				String[] ms = model.Split(Convert.ToChar(","));
				if (ms.Length >= 2)
				{
					int firmwareVer = 0;
					// A non-numeric minimum stays 0, so that entry matches its model at any
					// firmware version.
					try {firmwareVer = int.Parse(ms[1]);} catch {}

					if (m_sModelName.ToLower().IndexOf(ms[0].ToLower()) >= 0 &&
						siFirmwareVersion >= firmwareVer)
						return true;
				}
			}
		}
		
		return false;
	}
	
    /// <summary>
    /// base.Stop runs first. Without a message builder the state goes straight to Stopped;
    /// otherwise stop and local-mode commands are queued, reversing the first two steps of
    /// SendInitCommands, and both replies and timeouts go to the stopping handlers.
    /// </summary>
    public override void Stop()
    {
        LorledorStarModbusMsgCommandID msgCmdID;

        base.Stop();
        
        // No builder means no command can be built, so the stopped state is set here instead of
        // waiting for a stopping response.
        if (m_msgBuilder == null)
		{
			UpdateDriverState (DriverState.Stopped);
            return;
		}
            
        // Stop is queued before SetModeLocal so that sampling halts while the instrument is still
        // under remote control.
        msgCmdID = LorledorStarModbusMsgCommandID.InstrumentStop;
        QueueMessage((DriverMsg)m_msgBuilder.BuildMessage(msgCmdID), 
                     (int)msgCmdID, 0, MaxRetries, TimeoutMedium/2, 
                     m_delResponseStopping, m_delTimeoutStop);

		msgCmdID = LorledorStarModbusMsgCommandID.SetModeLocal;
		QueueMessage((DriverMsg)m_msgBuilder.BuildMessage(msgCmdID), 
		             (int)msgCmdID, TimeoutMedium, MaxRetries, TimeoutMedium/2, 
		             m_delResponseStopping, m_delTimeoutStop);
    }
    
    /// <summary>
    /// Acts only on the GetDataTypes reply. It walks 16 particle entries (registers 30009 to 30039,
    /// two registers each) and 16 analog entries (30041 to 30071), setting the data type, enable
    /// state and location of each input channel, fills m_ParticleMass for airborne channels, and
    /// rebuilds the summation object. Any exception is logged, leaving the channels processed so
    /// far as they are.
    /// </summary>
    private void OnResponseInit(object sender, EventArgsDriverMsgResponse e)
    {
    	InstrumentDataInputSettings idis;
    	short[] arrDataRegRead = null;
    	String sTemp;
    	
    	short  chanIndex;
    	
    	double x;
    	
    	int chanReg;
    	int chanRegLast;
    	
    	int chanIndexInput;

    	// ResponseInitBase decides whether this reply is processed at all; when it returns false
    	// nothing below runs.
    	if (!ResponseInitBase(sender, e))
    		return;
    	
    	try
    	{
    		//get the Tag (if any) from the sent command
            DriverMsgTagRt tag = (DriverMsgTagRt)((DriverMsg)e.Message.CommandSent).Tag;

            //get registers
            if (e.Message is DriverMsgResponseModbusReadRegs)
                arrDataRegRead = ((DriverMsgResponseModbusReadRegs)e.Message).ReadRegisters;
            else
                arrDataRegRead = null;

            // The sample-volume type is set from the product name before the channels are walked.
            if ((LorledorStarModbusMsgCommandID)tag.CommandID == LorledorStarModbusMsgCommandID.GetDataTypes)
            {
	    		if (m_sProductName.Equals("LPC"))
					m_inputSampleVolume.DataType = DataTypes.LiquidSampleVolume;
				else
					m_inputSampleVolume.DataType = DataTypes.SampleVolume;
	    		
				int chanPrevIndexInput = -1;
				double chanPrevSize = 0;
				
	    		chanIndexInput = 0;
				// Example of the walk: the first pass reads the type string from the pair at 30009
				// and 30010 for channel 0, and the 16th pass reads 30039 and 30040 for channel 15.
				chanRegLast = ModbusConvert.PlcAddressToZeroBasedAddress(30039); //particle count table regs, last reg is flag
				chanReg = ModbusConvert.PlcAddressToZeroBasedAddress(30009); //particle count data regs, first reg is flag
				
				// Density comes from the particle_density property (default 2.5) as text; if it
				// does not parse back to a double, 2.5 is used in each mass calculation below.
				String density = PropertyManager.Get("particle_density", 2.5).ToString();	
				double particleDensity = 0;
				int chanInc = 0;
				
				// Only channels already enabled are examined; a disabled channel keeps its
				// previous settings, though its index and register still advance.
				while (chanReg <= chanRegLast)
				{
					if (m_inputCumulativeParticleChannels[chanIndexInput].Enabled)
					{
						sTemp = ExpressConvert.ShortsToStr(arrDataRegRead, chanReg, chanReg+1);
						// In remote-CEMS mode this branch is never taken, so channels 0 and 1 get
						// their sizes from the driver parameter and all other channels are
						// disabled below.
						if (DataType.IsParticleCount(sTemp) && !m_ConnectedViaRemoteCEMS)
						{
							chanInc ++;
							
							// x is the particle size parsed from the type string; it becomes the
							// size of all of the channel's derived types.
							x = ExpressConvert.StringToFloat(sTemp, true);
		
		                    if (m_sProductName.Equals("LPC"))
		                    {
								idis = m_inputDifferentialParticleChannels[chanIndexInput];
								idis.DataType = DataType.CreateLiquidDifferentialParticleCountType(x);
								
								idis = m_inputSummationParticleChannels[chanIndexInput];
								idis.DataType = DataType.CreateLiquidSummationParticleCountType(x);
								
								idis = m_inputCumulativeParticleChannels[chanIndexInput];
								idis.DataType = DataType.CreateLiquidParticleCountType(x);
								
								idis = m_inputCumulativeNormalizedParticleChannels[chanIndexInput];
				           		idis.DataType = DataType.CreateLiquidNormalizedParticleCountType(x);
		                    }
		                    else
		                    {
								idis = m_inputDifferentialParticleChannels[chanIndexInput];
								idis.DataType = DataType.CreateDifferentialParticleCountType(x);
								
								idis = m_inputSummationParticleChannels[chanIndexInput];
								idis.DataType = DataType.CreateSummationParticleCountType(x);
								
								idis = m_inputCumulativeParticleChannels[chanIndexInput];
								idis.DataType = DataType.CreateAirborneParticleCountType(x);
								
								idis = m_inputCumulativeNormalizedParticleChannels[chanIndexInput];
				           		idis.DataType = DataType.CreateAirborneNormalizedParticleCountType(x);
				           		
				           		//Don't need IAQ channels to calc iaq, but do need to show/record them.
				           		idis = m_inputIAQMassConcentrationChannels[chanIndexInput];
								idis.DataType = DataType.CreateIAQMassConcentrationType(x);
								
                                //calculate mass for preceding particle counts
                                if (chanPrevIndexInput > -1)
                                {
                                    // Mass for a channel needs the next channel's size, so it is
                                    // computed one step late for the previous airborne channel.
                                    // Example with sizes 0.3, 0.5 and 1.0: channel 0 gets
                                    // CalcParticleMass(0.3, 0.5, d), channel 1 gets (0.5, 1.0, d),
                                    // and channel 2 is handled after the loop with an upper size
                                    // of 0. The LPC branch never sets chanPrevIndexInput, so
                                    // liquid counters get no mass values.
                                    if (double.TryParse(density, out particleDensity))
                                        m_ParticleMass[chanPrevIndexInput] = Math.CalcParticleMass(chanPrevSize, x, particleDensity);
                                    else
                                        m_ParticleMass[chanPrevIndexInput] = Math.CalcParticleMass(chanPrevSize, x, 2.5);
                                    
                                    chanPrevIndexInput = chanIndexInput;
                                    chanPrevSize = x;
                                }
                                else
                                {
                                    chanPrevIndexInput = chanIndexInput;
                                    chanPrevSize = x;
                                }
		                    }
						}
						else
						{
						    // Remote-CEMS mode maps just inputs 0 and 1, and only when they are
						    // enabled; each is forced enabled and given the contact's location for
						    // all five channel kinds.
						    if (m_ConnectedViaRemoteCEMS && (chanIndexInput == 0 || chanIndexInput == 1))
						    {
								chanInc ++;
			                    double chanOneSize = 0;
			                    double chanTwoSize = 0;

			                    // A missing or non-numeric remote_cems_chan_size leaves both sizes
			                    // at 0, so the channel types are created with size 0.
			                    sTemp = m_cfgDriver.Parameters.get_Param(ParamRemoteCEMSChanSizeKey);
			                    try
			                    {
			                        GetChannelSizes((RemoteCEMSChanSize)int.Parse(sTemp), out chanOneSize, out chanTwoSize);
			                    }
			                    catch {}
			                    if (chanIndexInput == 0)
			                    {
			                        //first input maps to very first channel
			                        idis = m_inputCumulativeParticleChannels[chanIndexInput];
			                        idis.DataType = DataType.CreateAirborneParticleCountType(chanOneSize);
			                        idis.Enabled = true;
			                        idis.LocationID = m_cfgContact.LocationID;
			                        
                                    idis = m_inputCumulativeNormalizedParticleChannels[chanIndexInput];
                                    idis.DataType = DataType.CreateAirborneNormalizedParticleCountType(chanOneSize);
                                    idis.Enabled = true;
                                    idis.LocationID = m_cfgContact.LocationID;
							
                                    idis = m_inputDifferentialParticleChannels[chanIndexInput];
                                    idis.DataType = DataType.CreateDifferentialParticleCountType(chanOneSize);    
                                    idis.Enabled = true;
                                    idis.LocationID = m_cfgContact.LocationID;										

                                    idis = m_inputIAQMassConcentrationChannels[chanIndexInput];
                                    idis.DataType = DataType.CreateIAQMassConcentrationType(chanOneSize);    
                                    idis.Enabled = true;
                                    idis.LocationID = m_cfgContact.LocationID;
									
                                    idis = m_inputSummationParticleChannels[chanIndexInput];
                                    idis.DataType = DataType.CreateSummationParticleCountType(chanOneSize);
                                    idis.Enabled = true;
                                    idis.LocationID = m_cfgContact.LocationID;
                                    
                                    x = chanOneSize;
			                    }
			                    else
			                    {
			                        //second input maps to second channel
                                    idis = m_inputCumulativeParticleChannels[chanIndexInput];
                                    idis.DataType = DataType.CreateAirborneParticleCountType(chanTwoSize);
                                    idis.Enabled = true;
                                    idis.LocationID = m_cfgContact.LocationID;
                                    
                                    idis = m_inputCumulativeNormalizedParticleChannels[chanIndexInput];
                                    idis.DataType = DataType.CreateAirborneNormalizedParticleCountType(chanTwoSize);
                                    idis.Enabled = true;
                                    idis.LocationID = m_cfgContact.LocationID;
                                    
                                    idis = m_inputDifferentialParticleChannels[chanIndexInput];
                                    idis.DataType = DataType.CreateDifferentialParticleCountType(chanTwoSize);    
                                    idis.Enabled = true;
                                    idis.LocationID = m_cfgContact.LocationID;

                                    idis = m_inputIAQMassConcentrationChannels[chanIndexInput];
                                    idis.DataType = DataType.CreateIAQMassConcentrationType(chanTwoSize);    
                                    idis.Enabled = true;
                                    idis.LocationID = m_cfgContact.LocationID;
									
                                    idis = m_inputSummationParticleChannels[chanIndexInput];
                                    idis.DataType = DataType.CreateSummationParticleCountType(chanTwoSize);
                                    idis.Enabled = true;
                                    idis.LocationID = m_cfgContact.LocationID;

                                    x = chanTwoSize;
			                    }

                                //calculate mass for preceding particle counts
                                if (chanPrevIndexInput > -1)
                                {
                                    if (double.TryParse(density, out particleDensity))
                                        m_ParticleMass[chanPrevIndexInput] = Math.CalcParticleMass(chanPrevSize, x, particleDensity);
                                    else
                                        m_ParticleMass[chanPrevIndexInput] = Math.CalcParticleMass(chanPrevSize, x, 2.5);
                                    
                                    chanPrevIndexInput = chanIndexInput;
                                    chanPrevSize = x;
                                }
                                else
                                {
                                    chanPrevIndexInput = chanIndexInput;
                                    chanPrevSize = x;
                                }
						    }
						    else
						    {
							    //Not a valid particle count channel or the instrument is connected via remote CEMS and the channel is 
							    //not 1 or 2. Disable it.
								idis = m_inputCumulativeParticleChannels[chanIndexInput];
								// Non-particle entries, and remote-CEMS channels beyond input 1,
								// are disabled with type None across all five channel kinds, so
								// SaveData writes nothing for them.
								idis.Enabled = false;
								idis.DataType = DataTypes.None;
		
								idis = m_inputCumulativeNormalizedParticleChannels[chanIndexInput];
								idis.Enabled = false;
								idis.DataType = DataTypes.None;
								
								idis = m_inputDifferentialParticleChannels[chanIndexInput];
								idis.Enabled = false;
								idis.DataType = DataTypes.None;

								idis = m_inputIAQMassConcentrationChannels[chanIndexInput];
								idis.Enabled = false;
								idis.DataType = DataTypes.None;
								
								idis = m_inputSummationParticleChannels[chanIndexInput];
								idis.Enabled = false;
								idis.DataType = DataTypes.None;
						    }
						}						
					}//if
																
					chanIndexInput ++;
					chanReg += 2;
				}//while
                
                //calculate mass for the very last preceding particle counts
                if (chanPrevIndexInput > -1)
                {
                    // The last airborne channel has no larger neighbour, so its mass uses 0 as the
                    // upper size.
                    if (double.TryParse(density, out particleDensity))
                        m_ParticleMass[chanPrevIndexInput] = Math.CalcParticleMass(chanPrevSize, 0, particleDensity);
                    else
                        m_ParticleMass[chanPrevIndexInput] = Math.CalcParticleMass(chanPrevSize, 0, 2.5);
                }
                
				//process analogs
	    		chanIndex = 0;
	    		// Analog types sit in the 16 register pairs from 30041 to 30071, and SaveData
	    		// reads the analog values with the same layout.
	    		chanRegLast = ModbusConvert.PlcAddressToZeroBasedAddress(30071);
				chanReg = ModbusConvert.PlcAddressToZeroBasedAddress(30041); 
				
				while (chanReg <= chanRegLast)
				{
					//process data type
					sTemp = ExpressConvert.ShortsToStr(arrDataRegRead, chanReg, chanReg+1);
					
					// Instrument channels are numbered from 1, so analog entry 0 becomes channel 1
					// and entry 15 becomes channel 16.
					idis = m_inputAnalogChannels[chanIndex];
					idis.DataType = new DataType(sTemp);
					idis.InstrumentChannel = Convert.ToInt16(chanIndex+1);
					// Types that are None or not selectable disable the channel, and a calibration
					// reference keeps its enable state but is given instrument channel 0. Channels
					// are not re-enabled here.
					if (idis.DataType.Equals(DataTypes.None) || !idis.DataType.IsSelectable())
						idis.Enabled = false;
					else if (idis.DataType.Equals(DataTypes.CalibrationReference))
						idis.InstrumentChannel = 0;
					
					chanIndex += 1;
					chanReg += 2;
				}
				
				// The summation object is built from the rolling/block, volume and volume-unit
				// properties, with defaults of rolling, 1.0 and cubic feet; SaveData refreshes
				// these settings on every record.
				Summation.SummationType method = PropertyManager.Get("summation_method_rolling", true) ? Summation.SummationType.Rolling : Summation.SummationType.Block;
				double volume = PropertyManager.Get("summation_volume", 1.0);
				int id = (int)UnitTypeID.FeetCubed;
				id = PropertyManager.Get("summation_volume_unit", id);
				Units unit = new Units(UnitServices.TypeIDToTypeString((UnitTypeID)id));
				// 16 matches the number of particle channels walked above, so channel index j in
				// SaveData stays in range.
				m_SummationObj = new Summation(method, 16, volume, unit);
            }//if           
    	}
    	catch (Exception ex)
    	{
    		Logging.DiagnosticServices.Log(ex);
    	}
    }
    
    /// <summary>
    /// Polling state machine keyed on the command ID stored in the sent message's tag.
    /// InstrumentStart leads to buffer caching or a serial-number check, the serial check leads to
    /// GetDeviceStatus, and each status reply queues GetData when new data is flagged and then
    /// queues the next status read. The loop therefore runs until a restart or a failure breaks it,
    /// and any unexpected command re-runs Start.
    /// </summary>
    private void OnResponseRunning(object sender, EventArgsDriverMsgResponse e)
    {
    	LorledorStarModbusMsgCommandID msgCmdID = LorledorStarModbusMsgCommandID.PumpStart;
    	short[] arrDataRegRead = null;
    
        if (m_cfgContact == null || e == null)
            return;

        if (e.Message == null)
            return;

        if (e.Message.CommandSent == null)
            return;

        if (((DriverMsg)e.Message.CommandSent).Tag == null)
            return;
        
    	try
    	{
            //get the Tag (if any) from the sent command
            DriverMsgTagRt tag = (DriverMsgTagRt)((DriverMsg)e.Message.CommandSent).Tag;

            //get registers
            if (e.Message is DriverMsgResponseModbusReadRegs)
                arrDataRegRead = ((DriverMsgResponseModbusReadRegs)e.Message).ReadRegisters;
            else
                arrDataRegRead = null;
    	
            // The tag's CommandID is the integer passed to QueueMessage, which is why every queue
            // call passes the command ID cast to int.
            switch ((LorledorStarModbusMsgCommandID)tag.CommandID)
            {
                // Marks the driver Running and sets the last real-time check time before deciding
                // between buffer caching and the serial-number check.
                case LorledorStarModbusMsgCommandID.InstrumentStart:
                    UpdateDriverState(DriverState.Running);
                    Log(true, false, Strings.LogDriverRTInstrumentStarted);
                	if (m_statusContact != null)
                	{
	                    m_statusContact.DriverMessage = Strings.DriverStatusSampling;
                		UpdateDriverStatus();
                	}
                    m_LastRealTimeDataCheck = DateTime.Now;

                    //buffer stuff.
                    if (m_cfgContact.DataBufferDownloadEnabled && m_NumberOfBufferRecords > 0 && !m_OneSecondDataRecording)
                    {
                        // With buffer download active, the buffer list is cleared and
                        // CacheOldestRecord is called instead of starting the serial check here.
                        m_BufferFirstRecordTime = DateTime.Now;
                        m_BufferArrayList.Clear();
                        CacheOldestRecord();
                    }
                    else
                    {
                        // Queued with 15000 as its third argument, a larger value than the 0 used
                        // by most commands in this class.
                        msgCmdID = LorledorStarModbusMsgCommandID.GetSerialNumber;
                        QueueMessage((DriverMsg)m_msgBuilder.BuildMessage(msgCmdID),
                                         (int)msgCmdID, 15000, MaxRetries, TimeoutMedium/2, m_delResponseRunning,
                                         m_delTimeoutRestart);
                    }
                    break;

                // A serial number different from the one stored by OnResponseDeviceInfo means
                // another instrument is now on the connection, so the driver re-initialises
                // through Start.
                case LorledorStarModbusMsgCommandID.GetSerialNumber:
                	// Registers 0 and 1 of the reply are combined with ShortsToInt, the same way
                	// the instrument ID was built from registers 40005 and 40006.
                	if (m_statusContact.InstrumentID == ExpressConvert.ShortsToInt(arrDataRegRead[0], arrDataRegRead[1]))
                	{
                        msgCmdID = LorledorStarModbusMsgCommandID.GetDeviceStatus;
                        QueueMessage((DriverMsg)m_msgBuilder.BuildMessage(msgCmdID),
                                    (int)msgCmdID, 0, MaxRetries, TimeoutMedium/2, m_delResponseRunning,
                                    m_delTimeoutRestart);
                    }
                    else
                    {
                        Log(true, true, Strings.LogDriverRTNewInstrumentDetected);
                        Start(); //re-init the driver
                    }
                    break;

                case LorledorStarModbusMsgCommandID.GetDeviceStatus:
                    //make sure the device is running before reading data
                    if ((arrDataRegRead[0] & 0x0001) == 0)
                    {
                        // Bit 0x0001 clear in the status word means the instrument is not
                        // sampling: an error is recorded, and Start re-runs the full
                        // initialisation.
                        m_statusContact.DataCollectionErrorOccurred = true;
                        m_statusContact.MeasurementErrorOccurred = false;
                        m_statusContact.ErrorMessages.Clear();
                        m_statusContact.ErrorMessages.Add(Strings.LogDriverRTInstrumentNotRunning);
                        UpdateDriverStatus();
                        Log(true, true, Strings.LogDriverRTInstrumentNotRunning);
                        Start(); //re-init the driver
                    }
                    else
                    {
						//get new data if not buffering
                        if ((arrDataRegRead[0] & 0x0004) != 0)
                        {
                        	// Bit 0x0004 set means a new record is ready; GetData is queued, and
                        	// its reply goes to the data handler.
                        	DiagnosticServices.LogDebug(String.Format("Location {0} - New Data Flag set, retrieving latest record.", InstrumentContactConfig.LocationID));
                        	
					        msgCmdID = LorledorStarModbusMsgCommandID.GetData;
					        QueueMessage((DriverMsg)m_msgBuilder.BuildMessage(msgCmdID),
					                    (int)msgCmdID, 0, MaxRetries, TimeoutMedium,
					                    m_delResponseData, m_delTimeoutRestart);
					                    
					   		// Clock resynchronisation repeats the stop, set-clock, save and start
					   		// steps of SendInitCommands. Its InstrumentStart has no response
					   		// handler, so it does not re-enter the InstrumentStart case above, and
					   		// m_bUpdateClock is not cleared in this method.
					   		if (m_bUpdateClock)
					   		{
					   			DiagnosticServices.LogInfo(String.Format("Location {0} - Attempting to update instrument clock.", InstrumentContactConfig.LocationID));
						        msgCmdID = LorledorStarModbusMsgCommandID.InstrumentStop; 
						        QueueMessage((DriverMsg)m_msgBuilder.BuildMessage(msgCmdID),
						        			 (int)msgCmdID, 0, MaxRetries, TimeoutMedium/2, m_delResponseStopping,
						        			 m_delTimeoutRestart);	
						        			 
						        msgCmdID = LorledorStarModbusMsgCommandID.SetClockHigh; 
						        QueueMessage((DriverMsg)m_msgBuilder.BuildMessage(msgCmdID, (short)0),
						        			 (int)msgCmdID, 0, MaxRetries, TimeoutMedium/2, m_delResponseInit,
						        			 m_delTimeoutRestart);
						
						        msgCmdID = LorledorStarModbusMsgCommandID.SetClockLow; 
						        QueueMessage((DriverMsg)m_msgBuilder.BuildMessage(msgCmdID, (short)0),
						        			 (int)msgCmdID, 0, MaxRetries, TimeoutMedium/2, null,
						        			 m_delTimeoutRestart);
						        			 
						        msgCmdID = LorledorStarModbusMsgCommandID.SaveClock;
						        QueueMessage((DriverMsg)m_msgBuilder.BuildMessage(msgCmdID),
						        			 (int)msgCmdID, 0, MaxRetries, TimeoutMedium/2, m_delResponseInit,
						        			 m_delTimeoutRestart);
						        			 
						        // The restart after the clock update needs no reply handling
						        // because the status poll below keeps the loop going.
						        msgCmdID = LorledorStarModbusMsgCommandID.InstrumentStart; 
						        QueueMessage((DriverMsg)m_msgBuilder.BuildMessage(msgCmdID),
						        			 (int)msgCmdID, 0, MaxRetries, TimeoutMedium, null,
						        			 m_delTimeoutRestart);
						     }
                        }
						         
						// The next status read is queued with 250 in one-second mode and with half
						// the sample time in milliseconds otherwise; with sample_time 60 that is
						// 30 * 1000 = 30000.
						if (m_OneSecondDataRecording)
						{
					        msgCmdID = LorledorStarModbusMsgCommandID.GetDeviceStatus;
					        QueueMessage((DriverMsg)m_msgBuilder.BuildMessage(msgCmdID),
					                    (int)msgCmdID, 250, MaxRetries, TimeoutMedium/2,
					                    m_delResponseRunning, m_delTimeoutRestart);
						}
						else
						{
					        msgCmdID = LorledorStarModbusMsgCommandID.GetDeviceStatus;
					        QueueMessage((DriverMsg)m_msgBuilder.BuildMessage(msgCmdID),
					                    (int)msgCmdID, Convert.ToInt32(m_SampleTime/2*1000), MaxRetries, TimeoutMedium/2,
					                    m_delResponseRunning, m_delTimeoutRestart);
					    }
                    }
                    break;

                default:
                	Start();
                    break;
            }//switch                
    	}
    	catch (Exception ex)
    	{
    		Logging.DiagnosticServices.Log(ex);
    	}
    }

    //Do some hardware checks here
    private void OnResponseDeviceInfo(Object sender, EventArgsDriverMsgResponse e)
    { 
    	// Reads the identity and settings block, stores the values shared with the rest of the
    	// driver, rejects unsupported products and models, settles the one-second, portable and
    	// location-number choices, creates or updates the instrument database record, and then
    	// calls SendInitCommands. An early return or an exception means SendInitCommands is not
    	// reached from here.
    	ConfigInstrument cfgInst = null;
    	DriverMsgResponseModbusReadRegs msg = null;
    	String sstrTemp;
    	Units   calViewerUnits;
    	float   calViewerVolume = 0;
    	int     device_id;
    	int     loc;
    	int     iTemp;
    	String  calDueDate = null;
    	
    	if (m_cfgContact == null || e == null)
            return;
    	
        if (e.Message == null)
            return;
        
    	//store serial and version info
        try
        {
        	// The cast assumes a register-read reply; another reply type throws and is logged by
        	// the catch at the end.
        	msg = ((DriverMsgResponseModbusReadRegs)e.Message);
        	if (msg.ReadRegisters == null)
        		return;

        	if (msg.ReadRegisters.Length == 0)
        		return;
        	
        	//get instrument ID
        	loc = ModbusConvert.PlcAddressToZeroBasedAddress(40005);
        	// Instrument ID comes from registers 40005 and 40006; OnResponseRunning later compares
        	// the serial number against it, and SaveData uses it to find the database record.
        	iTemp = ModbusConvert.PlcAddressToZeroBasedAddress(40006);
			device_id = ExpressConvert.ShortsToInt(msg.ReadRegisters[loc], msg.ReadRegisters[iTemp]);
			m_statusContact.InstrumentID = device_id;
			
			//get product name
			loc = ModbusConvert.PlcAddressToZeroBasedAddress(40007);
			// Product and model names each take eight registers (loc to loc+7); the product name
			// is upper-cased and trimmed for the equality checks that follow.
			sstrTemp = ExpressConvert.ShortsToStr(msg.ReadRegisters, loc, loc+7);
			m_sProductName = sstrTemp.ToUpper().Trim();
			
            //get model name
			loc = ModbusConvert.PlcAddressToZeroBasedAddress(40015);
			sstrTemp = ExpressConvert.ShortsToStr(msg.ReadRegisters, loc, loc+7);
			m_sModelName  = sstrTemp.Trim();
			
			// Remote-CEMS mode is set by an exact, case-insensitive match on the model name, and
			// it takes the flow rate from the driver parameter instead of register 40023.
			m_ConnectedViaRemoteCEMS = m_sModelName.ToUpper().Equals("REMOTE CEMS");
			if (m_ConnectedViaRemoteCEMS)
			{
			    sstrTemp = m_cfgDriver.Parameters.get_Param(ParamRemoteCEMSFlowRateKey);
			    m_fFlowRate = 0;
			    try
			    {
    			    m_fFlowRate = GetFlowRate ((RemoteCEMSFlowRate)int.Parse(sstrTemp));
                }
                catch {}
			}
			else
			{
    			//flow rate
    			loc = ModbusConvert.PlcAddressToZeroBasedAddress(40023);
    			// Example: a raw value of 10 becomes 0.1 for non-LPC products; LPC products keep
    			// the raw value.
    			m_fFlowRate  = Convert.ToSingle(msg.ReadRegisters[loc]);
    			if (!m_sProductName.Equals("LPC"))
    				m_fFlowRate /= 100; //convert 0.01cfs to cfs
			}
			
			//map version
			loc = ModbusConvert.PlcAddressToZeroBasedAddress(40001);
			// The map version set here gates behaviour in this method, in SendInitCommands and in
			// SaveData.
			m_msgBuilder.ModbusMapVersion = msg.ReadRegisters[loc];
			
			//firmware version
			loc = ModbusConvert.PlcAddressToZeroBasedAddress(40004);
			// Kept as a string and parsed with TryParse wherever it is compared, so a non-numeric
			// value counts as 0.
			m_siFirmwareVersion = msg.ReadRegisters[loc].ToString();
						
			Log(false, false, String.Format("Reg map version {0}, firmware version {1}", m_msgBuilder.ModbusMapVersion, m_siFirmwareVersion));

			//sample volume view (water treatment)
			if (m_msgBuilder.ModbusMapVersion >= 142)
			{
				// Register 40040 holds the view volume in hundredths: a raw 5000 gives 50.0.
				// SaveData multiplies LPC sample volume by ViewVolume/100, so 50.0 halves it. Maps
				// below 142 use 100.0, which leaves the volume unchanged.
				iTemp = 40040;
				loc = ModbusConvert.PlcAddressToZeroBasedAddress(iTemp);
				calViewerVolume = Convert.ToSingle(msg.ReadRegisters[loc])/100.0f;
			}
			else
				calViewerVolume = 100.0f;
			
			//sample volume units (liquid)
			calViewerUnits = UnitTypes.CubicFeetPerMinute;
			// Units come from the two-register string at 40041 when the map is 141 or later and
			// the counter is not in remote-CEMS mode; a blank string keeps cubic feet per minute.
			if (m_msgBuilder.ModbusMapVersion >= 141 && !m_ConnectedViaRemoteCEMS)
			{
				iTemp = 40041;
				loc = ModbusConvert.PlcAddressToZeroBasedAddress(iTemp);
				sstrTemp = ExpressConvert.ShortsToStr(msg.ReadRegisters, loc, loc+1);
				
				sstrTemp = sstrTemp.Trim();
				
				if (sstrTemp.Length > 0)
				{
					calViewerUnits = new Units(sstrTemp);
				}
			}
			
			//calibration due date
			calDueDate = DortaTra.Core.Strings.CalDueDateNotSupported;
			// Only models matching one of these name tests read a due date from 40047 and 40048;
			// the others keep the not-supported text, and a stored value of 0 or less gives the
			// not-set text.
			if (m_sModelName.ToLower().IndexOf("nanocount") >= 0
			    || m_sModelName.ToLower().IndexOf("nc") >= 0
			    || (m_sModelName.ToLower().IndexOf("remote") >= 0 && m_sModelName.EndsWith("4"))
			    || m_sModelName.ToUpper().Contains("APEX"))
			{
				loc = ModbusConvert.PlcAddressToZeroBasedAddress(40047);
				DateTime tempDate = ExpressConvert.IntToDateTime(ExpressConvert.ShortsToInt(msg.ReadRegisters[loc], msg.ReadRegisters[loc+1]));
				if (ExpressConvert.DateTimeToInt(tempDate) > 0)
				{
					calDueDate = tempDate.ToString("d");
				}
				else
				{
					calDueDate = DortaTra.Core.Strings.CalDueDateNotSet;
				}
			}

			// Cleared first so an older map, or the bit being clear, means full-length location
			// names in SendInitCommands.
			m_bAreLocationNamesHalved = false;
			if (m_msgBuilder.ModbusMapVersion >= 148)
			{
				iTemp = 40050;
				loc = ModbusConvert.PlcAddressToZeroBasedAddress(iTemp);
				if ((msg.ReadRegisters[loc] & 0x0008) != 0)
						m_bAreLocationNamesHalved = true;
			}			    
			
			//is validation mode supported
			bool isValidationSupported = m_sModelName.ToUpper().Contains("APEX");
            // Every contact entry matching this one on contact ID, connection type, connection ID
            // and location gets the flag, as well as the driver's own contact config.
            foreach (ConfigInstrumentContact c in InstrumentContactServices.InstrumentContacts)
			{
            	if (c.ContactID == m_cfgContact.ContactID &&
            	    c.ConnectionType == m_cfgContact.ConnectionType &&
            	    c.ConnectionID == m_cfgContact.ConnectionID &&
            	    c.LocationID == m_cfgContact.LocationID)
            	{
            		c.SupportsValidationMode = isValidationSupported;
            		m_cfgContact.SupportsValidationMode = isValidationSupported;
            	}
			}
			
			// Products other than these three are reported as unsupported and the driver restarts
			// through OnTimeoutRestart, without initialising the instrument.
			if (!(m_sProductName.Equals("PARTICLE") || m_sProductName.Equals("APC") || m_sProductName.Equals("LPC")))
			{
				m_statusContact.DataCollectionErrorOccurred = true;
				m_statusContact.MeasurementErrorOccurred = false;
				m_statusContact.DriverMessage = String.Empty;
				m_statusContact.ErrorMessages.Clear();
				m_statusContact.ErrorMessages.Add(Strings.DriverStatusNotAnLorledorApc);
				UpdateDriverStatus();
				Log(false, true, Strings.LogDriverRTInstrumentNotLorledorApc);
				OnTimeoutRestart(sender, null);
				return;
			}
			
			// A model name containing "hh" and ending in "13" is reported as not supporting
			// real-time collection and is rejected the same way.
			if (m_sModelName.ToLower().IndexOf("hh") >= 0 && m_sModelName.EndsWith("13"))
			{
				m_statusContact.DataCollectionErrorOccurred = true;
				m_statusContact.MeasurementErrorOccurred = false;
				m_statusContact.DriverMessage = String.Empty;
				m_statusContact.ErrorMessages.Clear();
				m_statusContact.ErrorMessages.Add(Strings.DriverStatusNotSupportRTDataCollection);
				UpdateDriverStatus();
				Log(false, true, Strings.LogDriverRTInstrumentNotSupportRealTimeDataCollection);
				OnTimeoutRestart(sender, null);
				return;
			}
			
			// One-second recording stays on only if the model qualifies and the map is at least
			// 145; each failed check is logged and turns the flag off before SendInitCommands
			// reads it.
			if (m_OneSecondDataRecording)
			{
				if (!IsOneSecondDataUpdateEnabled())
				{
					Log(true, true, String.Format(Strings.LogDriverRTInstrumentOneSecUpdateNotSupportedDevice, m_sModelName));
					m_OneSecondDataRecording = false;
				}
				
				if (m_OneSecondDataRecording && m_msgBuilder.ModbusMapVersion < 145)
				{
					Log(true, true, String.Format(Strings.LogDriverRTInstrumentNotOneSecUpdateNoteSupportedRegMap, m_msgBuilder.ModbusMapVersion));
					m_OneSecondDataRecording = false;
				}
			}
			
			// The record count decides whether SendInitCommands queues a historical download and
			// whether OnResponseRunning starts buffer caching.
			loc = ModbusConvert.PlcAddressToZeroBasedAddress(40024);
			m_NumberOfBufferRecords = Convert.ToInt16(msg.ReadRegisters[loc]);
			m_LastRecordCount = m_NumberOfBufferRecords;
			
            if (m_cfgContact.DataBufferDownloadEnabled && !m_OneSecondDataRecording)
            	Log(true, false, String.Format(Strings.LogBufferDLRecordCount, m_NumberOfBufferRecords));
            
            // Portable instruments report their own location in register 40026, and the contact is
            // moved to it; the log entry names the new and previous locations when
            // UpdateInstrumentContactLocation returns true.
            if (m_PortableUsage)
            {
            	loc = ModbusConvert.PlcAddressToZeroBasedAddress(40026);
            	int prevLocation = m_cfgContact.LocationID;
				int location = Convert.ToInt32(msg.ReadRegisters[loc]);
				if (UpdateInstrumentContactLocation(location))
					Log(true, false, String.Format(Strings.DriverRTChangedToPortableLocation, m_cfgContact.LocationID, prevLocation));
            }
			
            //add serial and version info to database
            cfgInst = InstrumentServices.Items.GetItemById(device_id);
            // A new instrument is added with its flow rate, units, view volume, firmware and due
            // date; if Add fails, the method returns before SendInitCommands.
            if (cfgInst == null)
            {
            	cfgInst = new ConfigInstrument (device_id,
            	                                  m_sModelName,
                                                  InstrumentServices.MakeName(m_sModelName),
                                                  ConfigInstrument.NeverDownloadedDate,
                                                  m_fFlowRate,
                                                  calViewerUnits);
                if (cfgInst == null)
                    return;
                cfgInst.ViewVolume = calViewerVolume;
                cfgInst.FirmwareVersion = m_siFirmwareVersion;
                cfgInst.CalDueDate = calDueDate;
                
                if (!InstrumentServices.Items.Add(cfgInst))
                    return;
            }
            else
            {
            	// For an existing record the flow rate is rewritten only in remote-CEMS mode,
            	// because there it comes from the driver parameter and can change between runs.
            	if (m_ConnectedViaRemoteCEMS)
            	{
            	    if (cfgInst.FlowRate != m_fFlowRate)
            	    {
            	        cfgInst.FlowRate = m_fFlowRate;
                        InstrumentServices.Update (cfgInst.InstrumentID);
            	    }
            	}
            	
	            // The record is saved only when firmware, due date or view volume differ, so an
	            // unchanged instrument causes no database update.
	            if (cfgInst.FirmwareVersion != m_siFirmwareVersion ||
	                cfgInst.CalDueDate != calDueDate ||
	                cfgInst.ViewVolume != calViewerVolume)
	            {
	                cfgInst.FirmwareVersion = m_siFirmwareVersion;
	                cfgInst.CalDueDate = calDueDate;
	                cfgInst.ViewVolume = calViewerVolume;
	                InstrumentServices.Update (cfgInst.InstrumentID);
	            }
            }
            
            //update status display
            UpdateDriverStatus();
            
            // This branch is the only place the workaround flag is cleared; Start has already set
            // it to true for every other model.
            if (m_sModelName.ToLower().IndexOf("remote") >= 0 &&
                !m_sModelName.ToLower().EndsWith("p"))
            {
            	//don't apply location number workaround to remote-based instruments (ie, Counter II LE + Remote)
            	//due to an incompatibility issue between the remote registers and Counter II LE registers
            	m_ApplyLocationNumberWorkaround = false;
            }
            else
            {
            	int iFirmwareVer = 0;
            	Int32.TryParse(m_siFirmwareVersion, out iFirmwareVer);
            	
            	if (iFirmwareVer < FIRMWARE_VERSION_WITH_FIXED_LOCATION_BUG)
            	    m_ApplyLocationNumberWorkaround = true;
            }
            
        	// Reached only after every check above has passed and the instrument record exists, so
        	// the init sequence can rely on the values stored above.
        	SendInitCommands();
    	}
        catch(Exception x)
        {
    		Logging.DiagnosticServices.Log(x);
        }
    }

    //ignore illegal function & frame errors
    public override Boolean HandleMessage(DriverMsg msg)
    {
        // Returning false tells the caller that a null message was not handled.
        if (msg == null)
            return false;

        // A Modbus exception reply is passed to OnTimeout with the command that caused it, so it
        // goes through the same retry and restart path as a lost reply instead of reaching a
        // response handler.
        if (msg is DriverMsgResponseModbusException)
        {
            DriverMsgResponseModbusException exmsg = (DriverMsgResponseModbusException)msg;
            OnTimeout(new DriverMsgTimeout(msg.DriverID, msg.Tag, exmsg.CommandSent));
            return true;
        }

        return base.HandleMessage(msg);
    }
    
    /// <summary>
    /// Last chance to adjust a message before it goes out. A message without a tag is refused with
    /// false, and the clock registers get their values here instead of at queue time so they carry
    /// the time of sending. A failed cast is logged and the message is still sent.
    /// </summary>
    protected override Boolean SendMessage(DriverMsg msg)
    {
        DriverMsgTagRt tag = null;
        
        //bail if we have a bad message
        if (msg == null)
            return false;
        
        //bail if we have a bad message tag
        if (msg.Tag == null)
            return false;

        // The tag must be a DriverMsgTagRt; the catch below logs the cast failure otherwise.
        try
        {
            //get the Tag (if any) from the sent command
            tag = (DriverMsgTagRt)msg.Tag;

            switch ((LorledorStarModbusMsgCommandID)tag.CommandID)
            {
                // The current time is stored as an int in the tag's Tag field, and element 1 of
                // IntToShorts is written to the high clock register.
                case LorledorStarModbusMsgCommandID.SetClockHigh:
                    DriverMsgCommandModbusWriteReg writeMsg = (DriverMsgCommandModbusWriteReg)msg;
                    tag.Tag = ExpressConvert.DateTimeToInt(DateTime.Now);
                    writeMsg.WriteValue = ExpressConvert.IntToShorts((int)tag.Tag)[1];
                    break;
                    
                // Writes element 0 of the int held in this message's tag; the cast throws, and the
                // catch logs it, if that Tag is not an int.
                case LorledorStarModbusMsgCommandID.SetClockLow:
                    ((DriverMsgCommandModbusWriteReg)msg).WriteValue = ExpressConvert.IntToShorts((int)tag.Tag)[0];
                    break;
            }//switch
        }
        catch (Exception x)
        {
        	Logging.DiagnosticServices.Log(x);
        }
        
        return base.SendMessage(msg);
    }

	/// <summary>
	/// Decodes one record into data points for the writer's location. Returns false without writing
	/// for a missing contact, status or instrument record, an unknown location, a timestamp already
	/// stored, or a real-time record not newer than the last start. Otherwise it writes sample
	/// time, volume, cumulative, differential, normalized, IAQ mass, summation and analog points,
	/// and it returns true even after a logged exception.
	/// </summary>
	protected override Boolean SaveData(short[] arrDataRegs, Boolean isBuffered, ref DortaTra.Database.DataSets.DataSetWriter writer, ref Boolean stopBufferDownload, ref DateTime dtTimeStamp)
	{
        ConfigInstrument cfgInst = null;
        Status status = new Status();
        double dataFlowCFM=0;
        double calData=0;
        double dataFlowCMM=0;
        int iData = 0;
        int j;
        int dataReg;
        int dataRegLast;
        int searchValReg;
        ushort dataFlags;
        byte dataStatus;
        Boolean bDataInvalid;
        DataPoint dataPoint = new DataPoint();
        
        int locationID = writer.LocationID;
        
        int impcsum = 0;
        
        // Cleared on entry, so only the duplicate-timestamp case below asks the caller to stop a
        // buffer download.
        stopBufferDownload = false;
        
        if (m_cfgContact == null || m_statusContact == null)
        	return false;
        
        try
        {
	        // The instrument record supplies the flow rate, its units and the view volume used in
	        // the volume calculation.
	        cfgInst = InstrumentServices.Items.GetItemById(m_statusContact.InstrumentID);
	        if (cfgInst == null)
	            return false;
	
	        //get the timestamp
	        dataReg = ModbusConvert.PlcAddressToZeroBasedAddress(30001);
	        // Registers 30001 and 30002 form the record timestamp, which is used for every point
	        // written from this record.
	        iData = ExpressConvert.ShortsToInt(arrDataRegs[dataReg], arrDataRegs[dataReg + 1]);
	        dtTimeStamp = ExpressConvert.IntToDateTime(iData);
	
	        //get status
	        dataReg = ModbusConvert.PlcAddressToZeroBasedAddress(30007);
	        // The status byte is the low byte of the register after 30007.
	        dataStatus = (byte)arrDataRegs[dataReg + 1];
			dataReg = ModbusConvert.PlcAddressToZeroBasedAddress(30005);
	        // 0xEF clears bit 0x10 and 0xDF clears bit 0x20 before the byte becomes the Status
	        // attached to every point.
	        dataStatus &= 0xEF; //mask off calibration bit
	        dataStatus &= 0xDF;
	        status = new Status(dataStatus);
	
	        //make sure were not going to index an array out of bounds!!!
	        if (DortaTra.Database.Locations.LocationServices.Items[writer.LocationID] == null)
	            return false;
			
	        //sample time
	        dataReg = ModbusConvert.PlcAddressToZeroBasedAddress(30003);
	        // Halving and doubling rounds dataReg down to an even index: 2 gives 1 and back to 2,
	        // while 3 also gives 2.
	        searchValReg = dataReg/2; //this converts a dataReg into an index of type UINT16... so index = dataregIndex/2
	        writer.DataType = DataTypes.SampleTime;
	        writer.Units = m_inputSampleTime.Units;
	        writer.LocationID = locationID;
	        // The check runs with the writer set to the sample-time type, so a duplicate means a
	        // sample-time point already exists at this timestamp; the download is asked to stop
	        // and nothing is written.
	        if (writer.HasDataPoint(dtTimeStamp))
	        {
	        	stopBufferDownload = true;
	        	Log (false, false, String.Format (DortaTra.Core.Strings.RTDuplicateDataPoint, dtTimeStamp));
				return false;
	        }

            //Devices with firmware version 26.*, and later, do not report the sample start time on the last record
            //this causes DortaTra to report a non-start of sample record on the Lane Display.
            //to compensate for this, only record this record if DortaTra was started AFTER the timestamp.
            if (!isBuffered && m_LastUTCStartTimeStamp != null && m_LastUTCStartTimeStamp >= dtTimeStamp.ToUniversalTime())
                return false;
				
			//sample summation
			if (m_SummationObj != null)
			{
				// Summation settings are re-read from the properties for each record, so property
				// changes apply without rebuilding the object.
				m_SummationObj.SumType = PropertyManager.Get("summation_method_rolling", true) ? Summation.SummationType.Rolling : Summation.SummationType.Block;
				m_SummationObj.VolumeToCheck = PropertyManager.Get("summation_volume", 1.0);
				int id = (int)UnitTypeID.FeetCubed;
				id = PropertyManager.Get("summation_volume_unit", id);			
				m_SummationObj.VolumeToCheckUnit = new Units(UnitServices.TypeIDToTypeString((UnitTypeID)id));
			}
			
			//airflow
			dataReg = searchValReg*2;
			// The raw sample time is written as is, in the units of the sample-time input.
			iData = ExpressConvert.ShortsToInt(arrDataRegs[dataReg], arrDataRegs[dataReg + 1]);
			dataPoint = new DataPoint(iData, dtTimeStamp, status);
			writer.WriteDataPoint(dataPoint);

            dataFlowCFM = 0;
            dataFlowCMM = 0;
			// With a flow rate of zero or below no volume is written and the volume stays 0, so
			// normalized channels record suspended status instead of a value.
			if (cfgInst.FlowRate > float.Epsilon)
			{
                //evaluate flows
                calData = UnitServices.Convert(iData, m_inputSampleTime.Units, UnitTypes.Minutes);
                // Volume is sample time in minutes times flow in cubic feet per minute. Example:
                // 60 with a seconds unit is 1 minute, and at 1.0 CFM that gives 1.0 cubic foot, or
                // about 0.0283 cubic metres.
                dataFlowCFM = calData * UnitServices.Convert(cfgInst.FlowRate, cfgInst.FlowRateUnits, UnitTypes.CubicFeetPerMinute);
				dataFlowCMM = UnitServices.Convert(dataFlowCFM, UnitTypes.CubicFeetPerMinute, UnitTypes.CubicMetersPerMinute);
				
				// The LPC view-volume scaling is applied after the metric volume is computed, so
				// dataFlowCMM is not scaled.
				if (m_sProductName.Equals("LPC"))
				{
					dataFlowCFM *= (double)(cfgInst.ViewVolume/100.0);
				}
				
				//calculated sample volume
				m_inputSampleVolume.CopySettingsTo(writer);
				writer.LocationID = locationID;
				dataPoint = new DataPoint(dataFlowCFM, dtTimeStamp, status);
				writer.WriteDataPoint(dataPoint);
			}
			
			bDataInvalid = false;
			dataFlags = 0xFFFF;
			// The flag register at 30074 is read only on map 138 and later; earlier maps use
			// 0xFFFF, which has a set bit for each of the 16 channels.
			if (m_msgBuilder.ModbusMapVersion >= 138)
			{
				dataReg = ModbusConvert.PlcAddressToZeroBasedAddress(30074);
				dataFlags = (ushort)arrDataRegs[dataReg];
			}
			
			// These track the last valid channel so that each differential and IAQ value can be
			// written once the next channel's count is known.
			int countPrev = -1; //previous cumulative count, used by differential readings
			int chanPrev = -1; //previous channel, used by differential readings and particle mass conversions
			int countNormPrev = -1; //used by IAQ mass conversion
			int chanDiff = -1; //used by IAQ mass conversion
			double diffCount = 0;
			
			dataReg = ModbusConvert.PlcAddressToZeroBasedAddress(30009);
			dataRegLast = ModbusConvert.PlcAddressToZeroBasedAddress(30039);
			
			j = 0; //running certified channel number
			// Walks the same 16 register pairs as OnResponseInit, so index j lines up with the
			// channel arrays and the summation object.
			while (dataReg <= dataRegLast)
			{
				//check the data flags held in the last reg for validity
				bDataInvalid = ((dataFlags & 0x0001) == 1) ? true : false;
				// Each pass tests the lowest flag bit and shifts right one place, so bit 0 belongs
				// to channel 0 and bit 15 to channel 15; a set bit leads to the reading being
				// written.
				dataFlags = (ushort)ExpressConvert.ShiftRightInt(dataFlags,1);
				
	            //process certified channels
	            if (m_inputCumulativeParticleChannels[j].Enabled)
	            {
		            m_inputCumulativeParticleChannels[j].CopySettingsTo(writer);
		            writer.LocationID = locationID;
	                if (bDataInvalid)
		            {
		                //cumulative reading
		                iData = ExpressConvert.ShortsToInt(arrDataRegs[dataReg], arrDataRegs[dataReg + 1]);
		                dataPoint = new DataPoint(iData, dtTimeStamp, status);
		                writer.WriteDataPoint(dataPoint);

		            	if (countPrev > -1)
		            	{
                            //differential reading
                            m_inputDifferentialParticleChannels[chanPrev].CopySettingsTo(writer);
                            writer.LocationID = locationID;
            				// The previous channel's differential is its count minus this
            				// channel's count. Example: cumulative 1000, 400 and 50 give 600 for
            				// channel 0 and 350 for channel 1, and the final block writes 50 for
            				// channel 2.
            				diffCount = countPrev - iData;
            				
		                    dataPoint = new DataPoint(countPrev - iData, dtTimeStamp, status);
		                    writer.WriteDataPoint(dataPoint);

		            		countPrev = iData;
		            		chanPrev = j;
		            	}
		            	else
		            	{
		            		countPrev = iData;
		            		chanPrev = j;
		            	}
		            	
            			//summation
            			if (writer.DataCollectionType.Equals(DataCollectionTypes.Continuous) && m_SummationObj != null)
            			{
            		        // Summation runs only for continuous collection, using this record's
            		        // volume.
            		        double volume = dataFlowCFM;
            		        // For LPC products, a volume within 0.00001 of that ratio is replaced
            		        // by the fixed constant before it is passed to the summation.
            		        if (m_sProductName.Equals("LPC") && System.Math.Abs(volume - (1.0/283.16832)) < 0.00001)
            		           	volume = 0.00353147;
            				
	            		    // Add returns true when a summation total is ready; the total in
	            		    // impcsum is written to the channel's summation input and then reset
	            		    // to 0.
	            		    if (m_SummationObj.Add(j, iData, volume, dtTimeStamp, ref impcsum))
	            		    {
	    			            m_inputSummationParticleChannels[j].CopySettingsTo(writer);
	            		        writer.LocationID = locationID;
	                            dataPoint = new DataPoint(impcsum, dtTimeStamp, status);
	                            writer.WriteDataPoint(dataPoint);
	                            impcsum = 0;
	                        }
			            }
					}
		            else
		            {
		            	//cumulative reading
		                iData = 0; //default to zero
		                // A clear flag bit writes suspended status for the cumulative channel and
		                // leaves iData at 0.
		                writer.WriteStatus(DataCollectionState.Suspended, Strings.DataCollectionErrorSensorFailure, dtTimeStamp);
		            }

	                //process certified normalized channels
	                if (m_inputCumulativeNormalizedParticleChannels[j].Enabled)
	                {
	                	m_inputCumulativeNormalizedParticleChannels[j].CopySettingsTo(writer);
	                    writer.LocationID = locationID;
		                // Normalized value is count divided by volume, so 1000 counts in 1.0 cubic
		                // foot gives 1000; a clear flag bit or a zero volume records suspended
		                // status.
		                if (bDataInvalid && dataFlowCFM > double.Epsilon)
		                {
		                    calData = iData/dataFlowCFM;
		                    dataPoint = new DataPoint(calData, dtTimeStamp, status);
		                    writer.WriteDataPoint(dataPoint);

                            if (!m_sProductName.Equals("LPC"))
                            {
	                            // The first valid normalized channel only records its index; each
	                            // later one writes the IAQ value for the recorded channel and then
	                            // becomes the recorded channel. LPC products skip IAQ values.
	                            if (countNormPrev > -1)
				                {
									// Uses the most recent differential. Example: 600 particles
									// over 0.0283 cubic metres is about 21200 per cubic metre,
									// which is multiplied by that channel's particle mass from
									// OnResponseInit.
									double pm = diffCount/dataFlowCMM;
                					double iaqPM = m_ParticleMass[chanDiff] * pm;
				                    m_inputIAQMassConcentrationChannels[chanDiff].CopySettingsTo(writer);
                                    writer.LocationID = locationID;
                                    dataPoint = new DataPoint(iaqPM, dtTimeStamp, status);
                                    writer.WriteDataPoint(dataPoint);
				                    chanDiff = j;                            
				                }
                                else
                                {
                                    countNormPrev = iData;
                                    chanDiff = j;
                                }
                            }
		                }
		                else
		                {
		                    writer.WriteStatus(DataCollectionState.Suspended, Strings.DataCollectionErrorSensorFailure, dtTimeStamp);
		                }
	                }//if                
	            }//if
	            
	            j += 1;
				dataReg += 2;
			}//while
			
            // The last valid channel has no next channel, so its differential equals its own
            // cumulative count, and its IAQ value is derived from that count.
            if (countPrev > -1)
            {
                //differential reading
                m_inputDifferentialParticleChannels[chanPrev].CopySettingsTo(writer);
                writer.LocationID = locationID;
				
                // Written to the differential input of the last valid channel, the partner of the
                // cumulative point already written for it in the loop.
                dataPoint = new DataPoint(countPrev, dtTimeStamp, status);
                writer.WriteDataPoint(dataPoint);
				
				// Same per-cubic-metre and mass calculation as inside the loop, using the last
				// channel's own count.
				double pm = countPrev/dataFlowCMM;
				double iaqPM = m_ParticleMass[chanPrev] * pm;
                m_inputIAQMassConcentrationChannels[chanPrev].CopySettingsTo(writer);
                writer.LocationID = locationID;
                dataPoint = new DataPoint(iaqPM, dtTimeStamp, status);
                writer.WriteDataPoint(dataPoint);
            }//if
            
			bDataInvalid = false;
			dataFlags = 0xFFFF;
			// Analog flags come from register 30073 under the same map-version rule and bit order
			// as the particle flags.
			if (m_msgBuilder.ModbusMapVersion >= 138)
			{
				dataReg = ModbusConvert.PlcAddressToZeroBasedAddress(30073); //analog table regs, last reg is flag
				dataFlags = (ushort)arrDataRegs[dataReg];
			}
			
			j = 0; //running aux channel number
			dataReg = ModbusConvert.PlcAddressToZeroBasedAddress(30041); //analog table regs
			dataRegLast = ModbusConvert.PlcAddressToZeroBasedAddress(30071); //analog data regs
			// Walks the 16 analog pairs whose types OnResponseInit set, writing only enabled
			// channels.
			while (dataReg <= dataRegLast)
			{
				//check the data flags held in the last reg for validity
				bDataInvalid = ((dataFlags & 0x0001) == 1) ? true : false;
				dataFlags = (ushort)ExpressConvert.ShiftRightInt(dataFlags,1);
				
	            //process auxiliary channels
	            if (m_inputAnalogChannels[j].Enabled)
	            {
		            m_inputAnalogChannels[j].CopySettingsTo(writer);
		            writer.LocationID = locationID;
	                if (bDataInvalid)
		            {
						iData = ExpressConvert.ShortsToInt(arrDataRegs[dataReg], arrDataRegs[dataReg+1]);

						// The two registers are combined, word-swapped and then reinterpreted by
						// IntToFloat to give the value that is written.
						iData = ExpressConvert.SwapWords(iData);
						
						calData = ExpressConvert.IntToFloat(iData);
						
						dataPoint = new DataPoint(calData, dtTimeStamp, status);
						writer.WriteDataPoint(dataPoint);
		            }
		            else
		            {
		                writer.WriteStatus(DataCollectionState.Suspended, Strings.DataCollectionErrorSensorFailure, dtTimeStamp);
		            }
	            }//if
                
                j += 1;
				dataReg += 2;
			}//while

        }
        catch (Exception x)
        {
    		Logging.DiagnosticServices.Log(x);
        }

        // Also reached after a logged exception, so a record that failed part way still reports
        // true.
        return true;
	}
	
	/// <summary>
	/// Label for a flow-rate option; the two named values match the 0.1 and 1.0 that GetFlowRate
	/// returns.
	/// </summary>
	public static String GetName (RemoteCEMSFlowRate flowRate)
	{
	    switch (flowRate)
	    {
	        case RemoteCEMSFlowRate.RemoteCEMSFlowRate_10: return "0.1 CFM";
	        case RemoteCEMSFlowRate.RemoteCEMSFlowRate_100: return "1.0 CFM";
    	    default: return "Unknown Flow Rate";
	    }
	}
	
	/// <summary>
	/// Label for a channel-size option; each pair matches the sizes GetChannelSizes assigns to
	/// inputs 0 and 1.
	/// </summary>
	public static String GetName (RemoteCEMSChanSize chanSize)
	{
	    switch (chanSize)
	    {
	        case RemoteCEMSChanSize.RemoteCEMSChanSize_0_2_and_0_3: return "0.2 & 0.3 µm";
	        case RemoteCEMSChanSize.RemoteCEMSChanSize_0_3_and_0_5: return "0.3 & 0.5 µm";
	        case RemoteCEMSChanSize.RemoteCEMSChanSize_0_5_and_5_0: return "0.5 & 5.0 µm";
    	    default: return "Unknown Channel Size";
	    }
	}
	
	/// <summary>
	/// Both out values are assigned on every path, and unknown values give 0 and 0.
	/// </summary>
	private void GetChannelSizes (RemoteCEMSChanSize chanSize, out double chanOneSize, out double chanTwoSize)
	{
	    switch (chanSize)
	    {
	        case RemoteCEMSChanSize.RemoteCEMSChanSize_0_2_and_0_3:
	            chanOneSize = 0.2;
	            chanTwoSize = 0.3;
	            break;
	            
            case RemoteCEMSChanSize.RemoteCEMSChanSize_0_3_and_0_5:
	            chanOneSize = 0.3;
	            chanTwoSize = 0.5;
	            break;

            case RemoteCEMSChanSize.RemoteCEMSChanSize_0_5_and_5_0:
	            chanOneSize = 0.5;
	            chanTwoSize = 5.0;
	            break;

 	       default:
	            chanOneSize = 0;
	            chanTwoSize = 0;
	            break;
		}
	}
	
	/// <summary>
	/// Returns 0 for an unknown option; a stored flow rate of 0 makes SaveData skip the volume
	/// point and the normalized values.
	/// </summary>
	private float GetFlowRate (RemoteCEMSFlowRate flowRate)
	{
	    switch (flowRate)
	    {
	        case RemoteCEMSFlowRate.RemoteCEMSFlowRate_10: return 0.1f;
	        case RemoteCEMSFlowRate.RemoteCEMSFlowRate_100: return 1.0f;
    	    default: return 0;
	    }
	}
}//class
}//namespace
