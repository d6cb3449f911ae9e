/*
 * Immutable event data for one log entry: timestamp, user name, entry type, message, and a delay
 * flag that defaults to false. A null message is stored as an empty string, so readers of Message
 * need no null check; the other values are kept as passed.
 */
using System;

namespace Logging
{
   public class
   EventArgsLog : EventArgs
   {
      public
      EventArgsLog(DateTime dtTimestamp,
                   string sUserName,
                   LogEntryType iType,
                   string sMessage,
                   bool delayEventLogTableUpdate = false)
      {
         m_dtTimestamp = dtTimestamp;
         m_sUserName = sUserName;
         m_iType = iType;
         m_sMessage = sMessage;
         if (m_sMessage == null)
            m_sMessage = string.Empty;
         m_delayEventLogTableUpdate = delayEventLogTableUpdate;
      }

      public DateTime Timestamp { get { return m_dtTimestamp; } }
      public string UserName { get { return m_sUserName; } }
      public LogEntryType Type { get { return m_iType; } }
      public string Message { get { return m_sMessage; } }
      public bool DelayEventLogTableUpdate { get { return m_delayEventLogTableUpdate;  } }


      //Private Member Variables
      DateTime m_dtTimestamp;
      private string m_sUserName;
      private LogEntryType m_iType;
      private string m_sMessage;
      private bool m_delayEventLogTableUpdate;
   }
}
