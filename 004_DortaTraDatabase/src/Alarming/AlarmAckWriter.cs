/*
 * Records an acknowledgement of an alarm. It inserts a row into alarm_log_ack, writes an alert to
 * the application log, and raises a static event that carries the new AlarmAck. The AlarmLogEntry
 * overload only passes the entry's ID, time stamp and data set ID on to the main overload. Null is
 * returned when no usable user is found or the insert reports no affected rows. In those cases
 * nothing is logged and no event fires.
 */
using DortaTra.Core;
using DortaTra.DataStructures.Alarming;
using Security;
using System;

namespace DortaTra.Database.Alarming
{
    public class AlarmAckWriter
    {
        #region Events
        
        /// <summary>
        /// This static backing delegate is shared by every caller in the process, so handlers stay
        /// attached until they are removed. Events are raised with a null sender.
        /// </summary>
        static EventHandler<EventArgsAlarmAck> AckedAlarmLogEntryEvent;

        public static event EventHandler<EventArgsAlarmAck> AckedAlarmLogEntry
        {
            add{ AckedAlarmLogEntryEvent += value; }
            remove{ AckedAlarmLogEntryEvent -= value; }
        }

        #endregion Events

        #region static members

        public static AlarmAck Write(AlarmLogEntry entry,
                                            String sMessage,
                                            ConfigUser user = null)
        {
            // A null entry returns null without touching the database.
            if (null == entry) { return null; }
            return Write(entry.ID, entry.TimeStamp, entry.DataSetID, sMessage, user);
        }

        public static AlarmAck Write(Int32 iAlarmEntryID,
                                            DateTime dtAlarmedOn,
                                            Int32 iDataSetID,
                                            String sMessage,
                                            ConfigUser user = null)
        {
            // Without an explicit user the current user is used. No user, or a UserID of -1, means
            // no ack is written and null is returned.
            user = user ?? Database.UserServices.CurrentUser;
            if (null == user || user.UserID == -1) { return null; }

            // The time is taken once, so the stored entered_on column and the returned AlarmAck
            // hold the same value.
            DateTime dtEntered = DateTime.Now;

            // make sure we have a string
            if (null == sMessage) { sMessage = String.Empty; }
            // and correct length
            else if (255 < sMessage.Length) { sMessage = sMessage.Substring(0, 255); }

            // get the entered by name
            String sEnteredBy = user.NameFull ?? String.Empty;
            // trim the name if too long
            if (64 < sEnteredBy.Length) { sEnteredBy = sEnteredBy.Substring(0, 64); }

            // write data to database
            String sSQL =   "INSERT INTO alarm_log_ack "
                            + "(alarm_log_id, data_set_id, alarm_date_time, entered_on, entered_by, message) VALUES "
                            + "(" + iAlarmEntryID.ToString() + ", "
                                + iDataSetID.ToString() + ", "
                                + Database.DatabaseServices.DB.Main.Convert.DateTimeToSql(dtAlarmedOn) + ", "
                                + Database.DatabaseServices.DB.Main.Convert.DateTimeToSql(dtEntered) + ", "
                                + Database.DatabaseServices.DB.Main.Convert.StringToSql(sEnteredBy) + ", "
                                + Database.DatabaseServices.DB.Main.Convert.StringToSql(sMessage) + ")";

            // stop if we couldn't save the ack
            if (Database.DatabaseServices.DB.Main.SqlExecute(sSQL) < 1) { return null; }
            
            // sSQL is reused here as the log text, formatted with the alarm entry ID.
            sSQL = String.Format(Strings.LogAlarmLogEntryAcked, iAlarmEntryID.ToString());
            // A blank entered-by name is logged without a user name. Otherwise the log entry is
            // attributed to that name.
            if (String.IsNullOrWhiteSpace(sEnteredBy))
            {
                Database.LogServices.Write(Logging.LogEntryType.Alert, sSQL, true);
            }
            else
            {
                // log as user's name
                 Database.LogServices.Write(sEnteredBy, Logging.LogEntryType.Alert, sSQL, true);
            }

            // create and return the AlarmAck
            AlarmAck oAck = new AlarmAck(iAlarmEntryID, iDataSetID, dtAlarmedOn, dtEntered, sEnteredBy, sMessage);
            // notify listeners of new ack
            if (null != AckedAlarmLogEntryEvent)
            {
                // This runs only after a successful insert and log write, so listeners receive the
                // truncated message and name that were actually stored.
                AckedAlarmLogEntryEvent.Invoke(null, new EventArgsAlarmAck(oAck));
            }
            // return the ack
            return oAck;

        }
        #endregion
    }
}
