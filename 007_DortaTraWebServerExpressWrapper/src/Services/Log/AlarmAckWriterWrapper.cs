/*
 * Forwards acknowledgement writes and the AckedAlarmLogEntry event to the static AlarmAckWriter
 * behind IAlarmAckWriterWrapper. Handlers attach to the static event, so they outlive this
 * instance until they are removed.
 */
using System;
using Security;
using DortaTra.Database.Alarming;
using DortaTra.DataStructures.Alarming;

namespace DortaTra.WebServer.ExpressWrapper.Services.Log
{
  public class AlarmAckWriterWrapper : IAlarmAckWriterWrapper
  {
    public event EventHandler<EventArgsAlarmAck> AckedAlarmLogEntry
    {
      add { AlarmAckWriter.AckedAlarmLogEntry += value; }
      remove { AlarmAckWriter.AckedAlarmLogEntry -= value; }
    }

    public AlarmAck Write(AlarmLogEntry entry, string message, ConfigUser user = null)
    {
      return AlarmAckWriter.Write(entry, message, user);
    }

    public AlarmAck Write(int alarmEntryID, DateTime alarmedOn, int dataSetID, string message, ConfigUser user = null)
    {
      return AlarmAckWriter.Write(alarmEntryID, alarmedOn, dataSetID, message, user);
    }
  }
}
