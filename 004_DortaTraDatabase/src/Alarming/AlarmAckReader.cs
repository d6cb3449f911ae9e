/*
 * Loads alarm acknowledgements from the alarm_log_ack table for a time window and groups them into
 * one history per alarm log entry. Callers set the window with SetTimeRange, call Load, and then
 * read AckHistories. The start time, end time and history collection are the state these calls
 * share. Load empties the collection before it checks anything, so a failed load leaves it empty.
 * Changing the window also empties it, so results from an old window are dropped.
 */
using System;
using System.Data;
using DortaTra.DataStructures.Alarming;

namespace DortaTra.Database.Alarming
{
    public class AlarmAckReader
    {
        #region Construction
        
        public AlarmAckReader()
        {
            // DateTime.MinValue marks a bound as unset. Load returns false until SetTimeRange has
            // given both bounds another value.
            m_dtStart = DateTime.MinValue;	
            m_dtEnd = DateTime.MinValue;
            m_colAckHistories = new AlarmAckHistoryCollection();
        }

        #endregion

        #region Public Members

        public AlarmAckHistoryCollection AckHistories { get { return m_colAckHistories; } }
        public DateTime EndTime { get { return m_dtEnd; } }
        public DateTime StartTime { get { return m_dtStart; } }

        public void Clear() 
        {
            if (null != m_colAckHistories){m_colAckHistories.Clear();}
        }
        public bool Load()
        {
            AlarmAckHistory oAckHistory = null;
            IDataReader oDataReader = null;
            String sSQL = String.Empty;

            Clear();
            
            // Both bounds must be set and in order. A start of 10:00 with an end of 09:00 gives
            // Compare > 0, so Load returns false with the collection already emptied by Clear.
            if (DateTime.Equals(m_dtStart, DateTime.MinValue)
                || DateTime.Equals(m_dtEnd, DateTime.MinValue)
                || DateTime.Compare(m_dtStart, m_dtEnd) > 0
                || null == m_colAckHistories)
            {
                return false;
            }

            // Both bounds are inclusive. Ordering by alarm_date_time means acks are added to each
            // history in alarm time order. The reads below depend on this column order by index (0
            // to 5).
            sSQL =   "SELECT alarm_log_id, data_set_id, alarm_date_time, entered_on, entered_by, message"
                    + " FROM alarm_log_ack"
                    + " WHERE alarm_date_time >= " + Database.DatabaseServices.DB.Main.Convert.DateTimeToSql(m_dtStart)
                    + " AND alarm_date_time <= " + Database.DatabaseServices.DB.Main.Convert.DateTimeToSql(m_dtEnd)
                    + " ORDER BY alarm_date_time";

            oDataReader = Database.DatabaseServices.DB.Main.SqlSelect(sSQL);
            // A failed select returns false and leaves the collection empty.
            if (null == oDataReader){return false;}
            while (oDataReader.Read())
            {
                // get the history
                oAckHistory = m_colAckHistories.GetByAlarmEntryID(oDataReader.GetInt32(0));
                if (null == oAckHistory) // if there wasn't a history, add one
                {
                    oAckHistory = new AlarmAckHistory(oDataReader.GetInt32(0));
                    m_colAckHistories.Add(oAckHistory);
                }
                if (null != oAckHistory) // add an ack to the history
                {
                    oAckHistory.Add(new AlarmAck(oAckHistory.AlarmLogEntryID,
                                                oDataReader.GetInt32(1),
                                                oDataReader.GetDateTime(2),
                                                oDataReader.GetDateTime(3),
                                                oDataReader.GetString(4),
                                                oDataReader.GetString(5)));
                }
            }
            oDataReader.Close();
            oDataReader.Dispose();
            return true;
        }
        public bool SetTimeRange(DateTime dtStart, DateTime dtEnd)
        {
            if (DateTime.Compare(dtStart, dtEnd) > 0)
            {
                return false;
            }
            // An unchanged window returns true without clearing, so histories already loaded stay
            // available.
            if (DateTime.Equals(dtStart, m_dtStart) && DateTime.Equals(dtEnd, m_dtEnd))
            {
                return true;
            }
            // A new window discards the histories loaded for the old one before the bounds change.
            Clear();
            m_dtStart = dtStart;	
            m_dtEnd = dtEnd;	
            return true;	
        }

        #endregion
        
        #region Private Members
        
        /// <summary>
        /// This is the single instance exposed by AckHistories. Load refills it in place, so a
        /// caller that holds the reference sees each new load.
        /// </summary>
        private readonly AlarmAckHistoryCollection m_colAckHistories;

        private DateTime m_dtEnd;
        private DateTime m_dtStart;

        #endregion
    }
}
