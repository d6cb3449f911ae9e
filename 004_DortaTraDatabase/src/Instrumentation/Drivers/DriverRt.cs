/*
 * Base class for real-time instrument drivers, adding instrument-contact tracking and status
 * publishing to the base Driver's start and stop cycle. The contact's ContactID finds this
 * driver's entry in the shared real-time status list and its current data sets. State and status
 * changes are pushed to that shared entry, and the alarm status is recomputed from the data sets
 * tied to the contact. Subclasses override the sampling and validating hooks, which do nothing
 * here.
 */
using System;

using DortaTra.Database.Database;
using DortaTra.Database.DataSets;
using DortaTra.Database.Statuses;
using DortaTra.Core;

using DortaTra.Database.Instrumentation.IO;
using DortaTra.DataStructures.DataSets;
using DortaTra.DataStructures.Instrumentation.Drivers;
using DortaTra.Database.Alarming;
using DortaTra.DataStructures.Alarming;
using DortaTra.Database.Databases;

namespace DortaTra.Database.Instrumentation.Drivers
{
  public abstract class DriverRt : DataStructures.Instrumentation.Drivers.Driver
  {
    #region Enumerated Datatypes

    public enum SampleTimeTypeToCheck
    {
        OneSecDataUpdate = 0,
        Sub30SecSampleTime
    }
    #endregion
    protected const int TimeoutSmall = 500;
    protected const int TimeoutMedium = 1000;
    protected const int TimeoutLarge = 5000;
    protected const int MaxRetries = 2;
    protected const int RealTimeReadDelay = 5; // secs
    //--------------------------------------------------
    // Protected Class Variables.
    //--------------------------------------------------
    protected ConfigInstrumentContact m_cfgContact;
    /// <summary>
    /// Its ContactID is kept equal to the configuration's by the InstrumentContactConfig setter.
    /// </summary>
    protected InstrumentContactStatus m_statusContact;

    //Addition to read firmware instrument
    protected string m_siFirmwareVersion;
    protected String m_sProductName;
    protected String m_sModelName;

    protected float m_fFlowRate;
    protected bool m_bHasLocNames;
    protected int m_SampleTime;
    protected int m_HoldTime;

    protected DateTime m_LastRTDataRecordSaved;
    /// <summary>
    /// UTC time of the last successful Start, or null after a failed one.
    /// </summary>
    protected DateTime? m_LastUTCStartTimeStamp;

    //--------------------------------------------------
    // Public and Protected Functions.
    //--------------------------------------------------

    #region Constructor Definitions...

    public DriverRt()
      : this(null)
    {
    }

    public DriverRt(ConfigDriver cfgDriver)
      : base(cfgDriver)
    {
      m_cfgContact = null;
      m_statusContact = new InstrumentContactStatus();
      m_siFirmwareVersion = "100";
      m_sProductName = string.Empty;
      m_sModelName = string.Empty;
      m_bHasLocNames = false;
      m_fFlowRate = 1.0F;
      m_SampleTime = 0;
      m_HoldTime = 0;
      m_LastRTDataRecordSaved = DateTime.MinValue;
    }

    #endregion

    /// <summary>
    /// Must be set before any state or status update, Stop, or alarm handling, because those read
    /// m_cfgContact.ContactID directly.
    /// </summary>
    public ConfigInstrumentContact InstrumentContactConfig
    {
        set
        {
            m_cfgContact = value;
            if ((m_statusContact != null) && (m_cfgContact != null))
                m_statusContact.ContactID = m_cfgContact.ContactID;
        }

        get
        {
            return m_cfgContact;
        }
    }

    public InstrumentContactStatus InstrumentContactStatus
    {
        get
        {
            return m_statusContact;
        }
    }

    /// <summary>
    /// Returns -1 when no contact configuration is set.
    /// </summary>
    public int InstrumentContactID
    {
        get
        {
            if (m_cfgContact == null)
                return -1;

            return m_cfgContact.ContactID;
        }
    }

    /// <summary>
    /// On success, resets the details gathered during a run: firmware back to 100, names,
    /// location-name flag, and sample and hold times. Flow rate and the last-saved record time
    /// carry over between runs.
    /// </summary>
    public override bool Start()
    {
      if (!base.Start())
        {
            m_LastUTCStartTimeStamp = null;
            return false;
        }
        m_LastUTCStartTimeStamp = DateTime.UtcNow;
        m_siFirmwareVersion = "100";
        m_sProductName = string.Empty;
        m_sModelName = string.Empty;
        m_bHasLocNames = false;
        m_SampleTime = 0;
        m_HoldTime = 0;

        return true;
    }

    public override void Stop()
    {
      // Calls made while already stopping or stopped return at once, so the cleanup below runs
      // once per stop.
      if ((DriverState == DriverState.Stopped) || (DriverState == DriverState.Stopping))
        return;
      // Sets Stopping, not Stopped. The cleanup then marks the contact's continuous collection
      // stopped, recomputes its alarm status and clears its alarm delay history.
      UpdateDriverState(DriverState.Stopping);

      // Clear all the contact statuses for all current real-time data.
      DataSetServices.UpdateInstrumentContactStatuses(m_statusContact.ContactID,
                                                      DataCollectionTypes.Continuous,
                                                      DataCollectionState.Stopped, string.Empty);
      // Clear the contact alarm status.
      UpdateInstrumentAlarmStatus();

      ClearAlarmDelayHistory();
      // Stop does not disable the driver, just stops any connection activities.
      if (m_cfgContact != null)
        Log(false, false, Strings.LogRTDriverStoppingInstrument);
    }

    public virtual void StartSampling()
    { ; }

    public virtual void StopSampling()
    { ; }

    public virtual void PauseSampling()
    { ; }

    public virtual void StopValidating()
    { ; }

    public virtual void StartValidating()
    { ; }

    /// <summary>
    /// After the base update, the new state is copied to this contact's entry in the shared status
    /// list, looked up fresh on each call. If there is no entry, nothing is published.
    /// </summary>
    protected override void UpdateDriverState(DriverState iDriverState)
    {
      base.UpdateDriverState(iDriverState);

      // Access the Instruments collection in case some other thread has changed it.
      CurrentRealTimeInstrumentStatus status = StatusServices.RealTimeInstrumentStatuses.GetByInstrumentContactID(m_cfgContact.ContactID);
      if (status != null)
          status.Update(DriverState);
    }

    protected override void UpdateDriverStatus()
    {
      base.UpdateDriverStatus();

      // Access the Instruments collection in case some other thread has changed it.
      CurrentRealTimeInstrumentStatus status = StatusServices.RealTimeInstrumentStatuses.GetByInstrumentContactID(m_cfgContact.ContactID);
      if (status != null)
        status.Update(m_statusContact);
    }

    protected void UpdateInstrumentAlarmStatus()
    {
      // Update the alarm status from the current real-time data sets.
      UpdateInstrumentAlarmStatus(DataSetServices.CurrentData);
    }

    /// <summary>
    /// Publishes the highest alarm status, by CompareTo, among this contact's data sets that have a
    /// status entry, starting from Unknown. For example, if two sets rank A below B, B is
    /// published; with no matching sets, Unknown is published. A null collection publishes nothing.
    /// </summary>
    protected void UpdateInstrumentAlarmStatus(CurrentDataCollection colDataSets)
    {
      if (colDataSets == null)
        return;

      // Set the overall alarm status for a thread or device.
      AlarmStatus iAlarmStatusThread = AlarmStatuses.Unknown;
      AlarmStatus iAlarmStatusSet;
      foreach (CurrentData data in colDataSets) {
        CurrentData cd = data;
        if (cd.InstrumentContactID == m_cfgContact.ContactID) {
          CurrentStatusDataSet curr = AlarmServices.DataSetStatuses[cd.Config.DataSetID];
          if (curr != null) {
            iAlarmStatusSet = new AlarmStatus(((CurrentStatus)curr).AlarmStatus.ID, false);
            if (iAlarmStatusSet.CompareTo(iAlarmStatusThread) > 0)
              iAlarmStatusThread = iAlarmStatusSet;
          }
        }
      }

      // Access the Current Real-Time Instrument Statuses in case some other thread has changed it.
      CurrentRealTimeInstrumentStatus status = StatusServices.RealTimeInstrumentStatuses.GetByInstrumentContactID(m_cfgContact.ContactID);
      if (status != null) {
        // Update the thread or device alarm status.
        status.Update(iAlarmStatusThread);
      }
    }

    /// <summary>
    /// Affects only data sets whose InstrumentContactID matches this contact and that have a status
    /// entry.
    /// </summary>
    protected void ClearAlarmDelayHistory()
    {
      CurrentData cd;

      if (DataSetServices.CurrentData == null)
        return;

      foreach (CurrentData data in DataSetServices.CurrentData) {
        cd = data;
        if (cd.InstrumentContactID == m_cfgContact.ContactID) {
          CurrentStatusDataSet curr = AlarmServices.DataSetStatuses[cd.Config.DataSetID];
          if (curr != null)
            curr.ClearAlarmDelayHistory();
        }
      }
    }
  }
}
