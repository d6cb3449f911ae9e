/*
 * Writes and purges the event log in the event_log table of the main connection. Write copies each
 * entry to the diagnostic log, inserts it with a timestamp, type code, quoted user name and
 * message, and then raises LogEntryAdded. Messages over 255 characters are split and the tail is
 * written as further entries. Delete and DeleteAll remove rows, compact the database file, raise
 * LogEntriesDeleted when rows went away, and then record their own action as a new Delete entry.
 * Both events are static and raised with a null sender.
 */
using System;
using DortaTra.Core;
using Strings = DortaTra.Core.Strings;
using Convert = System.Convert;
using EventArgs = System.EventArgs;

namespace DortaTra.Database.Database
{
public class LogServices {

   /// <summary>
   /// Limit per stored message. Write cuts longer messages and continues them in further rows.
   /// </summary>
   public const int MaxLogMessageLength = 255;

   private static System.EventHandler<System.EventArgs> LogEntriesDeletedEvent;
   public static event System.EventHandler<System.EventArgs> LogEntriesDeleted { add {LogEntriesDeletedEvent += value;} remove {LogEntriesDeletedEvent -= value;}}

   private static System.EventHandler<Logging.EventArgsLog> LogEntryAddedEvent;
   public static event System.EventHandler<Logging.EventArgsLog> LogEntryAdded { add {LogEntryAddedEvent += value;} remove {LogEntryAddedEvent -= value;}}

   /// <summary>
   /// All members are static, so no instance is created outside the class.
   /// </summary>
   private LogServices() {
   }

   /// <summary>
   /// Removes entries whose date_time is strictly earlier than dtEnd. Returns false when there is
   /// no main connection or the DELETE result is negative. The purge itself is logged afterwards,
   /// so the table keeps a record of it.
   /// </summary>
   public static bool Delete(System.DateTime dtEnd) {

      DatabaseConnection cConnection = null;
      string sQuery = string.Empty;
      int iResult = 0;


      // *** now physically delete the records ***
      cConnection = DatabaseServices.DB.Main;
      if (cConnection == null) {
         // ### couldn't connect to database file...
         return false;
      }


      // *** delete all log entries previous to the specified date ***
      sQuery = "DELETE FROM event_log WHERE date_time < " + cConnection.Convert.DateToSql(dtEnd);
      iResult = cConnection.SqlExecute(sQuery);
      // A negative result is treated as failure. Zero matched rows still counts as success and
      // only skips the event below.
      if (iResult < 0) {
         // ### some kind of unhandled error ###
         return false;
      }


      // *** do some housekeeping ***
      DatabaseServices.Compact(cConnection, cConnection.PathFileName);


      // *** signal all log entries deleted ***
      if (iResult > 0) {
         // Listeners are told only when at least one row was removed.
         if (LogEntriesDeletedEvent != null) { LogEntriesDeletedEvent.Invoke(null, System.EventArgs.Empty);}
      }



      // *** log the deletion event ***
      sQuery = string.Format(Convert.ToString(Strings.LogLogDeleteBefore), dtEnd);
      // Written after the purge and the event, so this entry survives the deletion it records.
      LogServices.Write(Logging.LogEntryType.Delete, sQuery);



      return true;
   }//Delete


   /// <summary>
   /// Same sequence as Delete but without a date filter. The closing log entry, if its insert
   /// succeeds, becomes the first row of the emptied table.
   /// </summary>
   public static bool DeleteAll() {

      DatabaseConnection cConnection = null;
      string sQuery = string.Empty;
      int iResult = 0;


      // *** now physically delete the records ***
      cConnection = DatabaseServices.DB.Main;
      if (cConnection == null) {
         // ### couldn't connect to database file...
         return false;
      }


      // *** delete all log entries ***
      iResult = cConnection.SqlExecute("DELETE FROM event_log");
      if (iResult < 0) {
         // ### some kind of unhandled error ###
         return false;
      }


      // *** do some housekeeping ***
      DatabaseServices.Compact(cConnection, cConnection.PathFileName);


      // *** signal all log entries deleted ***
      if (iResult > 0) {
         if (LogEntriesDeletedEvent != null) {LogEntriesDeletedEvent.Invoke(null, System.EventArgs.Empty);}
      }


      // *** log the deletion event ***
      sQuery = Convert.ToString(Strings.LogLogDeleteAll);
      LogServices.Write(Logging.LogEntryType.Delete, sQuery);


      return true;
   }//DeleteAll


   /// <summary>
   /// Maps each known entry type to its display string. Any value not listed, including integers
   /// cast to the enum, falls through to the Other string.
   /// </summary>
   public static string GetLogTypeName(Logging.LogEntryType iType) {

      string sRetVal = string.Empty;

      switch (iType) {
         case Logging.LogEntryType.Login:
            sRetVal = Convert.ToString(Strings.LogEntryTypeLogin);
            break;
         case Logging.LogEntryType.Logout:
            sRetVal = Convert.ToString(Strings.LogEntryTypeLogout);
            break;
         case Logging.LogEntryType.InstrumentDownload:
            sRetVal = Convert.ToString(Strings.LogEntryTypeInstrumentDownload);
            break;
         case Logging.LogEntryType.InstrumentUpload:
            sRetVal = Convert.ToString(Strings.LogEntryTypeInstrumentUpload);
            break;
         case Logging.LogEntryType.Display:
            sRetVal = Convert.ToString(Strings.LogEntryTypeDisplay);
            break;
         case Logging.LogEntryType.Print:
            sRetVal = Convert.ToString(Strings.LogEntryTypePrint);
            break;
         case Logging.LogEntryType.Export:
            sRetVal = Convert.ToString(Strings.LogEntryTypeExport);
            break;
         case Logging.LogEntryType.Post:
            sRetVal = Convert.ToString(Strings.LogEntryTypePost);
            break;
         case Logging.LogEntryType.Add:
            sRetVal = Convert.ToString(Strings.LogEntryTypeAdd);
            break;
         case Logging.LogEntryType.Modify:
            sRetVal = Convert.ToString(Strings.LogEntryTypeModify);
            break;
         case Logging.LogEntryType.Delete:
            sRetVal = Convert.ToString(Strings.LogEntryTypeDelete);
            break;
         case Logging.LogEntryType.Archive:
            sRetVal = Convert.ToString(Strings.LogEntryTypeArchive);
            break;
         case Logging.LogEntryType.Alert:
            sRetVal = Convert.ToString(Strings.LogEntryTypeAlert);
            break;
         case Logging.LogEntryType.Error:
            sRetVal = Convert.ToString(Strings.LogEntryTypeError);
            break;
         case Logging.LogEntryType.Startup:
            sRetVal = Convert.ToString(Strings.LogEntryTypeStartup);
            break;
         case Logging.LogEntryType.Shutdown:
            sRetVal = Convert.ToString(Strings.LogEntryTypeShutdown);
            break;
         case Logging.LogEntryType.Driver:
            sRetVal = Convert.ToString(Strings.LogEntryTypeDriver);
            break;
         case Logging.LogEntryType.Import:
            sRetVal = Convert.ToString(Strings.LogEntryTypeImport);
            break;
         default:
            sRetVal = Convert.ToString(Strings.LogEntryTypeOther);
            break;
      }

      return sRetVal;
   }//GetLogTypeName


   /// <summary>
   /// Logs under the current user's full name. When no one is logged in, that is the Unknown user
   /// that UserServices sets up at startup.
   /// </summary>
   public static void Write(Logging.LogEntryType iType, string sMessage, bool delayEventLogTableUpdate = false) {

      LogServices.Write(UserServices.CurrentUser.NameFull, iType, sMessage);
   }//Write


   /// <summary>
   /// Normalizes the inputs, cuts overlong messages, copies the entry to the diagnostic log, and
   /// stops there if the main database is not open. Otherwise it inserts the row. Only when the
   /// insert affects a row does it raise LogEntryAdded and then recurse with any cut-off tail, so
   /// one long message becomes several consecutive rows in order.
   /// </summary>
   public static void Write(string sUserName, Logging.LogEntryType iType, string sMessage, bool delayEventLogTableUpdate = false) {

      string sExtraMessage = string.Empty;
      string sQuery = string.Empty;
      System.DateTime dtEvent = new System.DateTime();
      int iLength = 0;
      int iIndex = 0;


      // *** write to the diagnostic log file as-is ***
      if (sUserName == null || sUserName.Length <= 0) { sUserName = Logging.NonUserNames.Unknown; }
      if (sMessage == null) { sMessage = string.Empty; }


      // restrict max message length ***
      else if (sMessage.Length > LogServices.MaxLogMessageLength)
      {
         // Leaves room for the trailing ellipsis: 255 - 3 = 252 characters of text at most.
         iLength = LogServices.MaxLogMessageLength - "...".Length;
         // Searches backwards from index 251 over all 252 leading characters for a space, so the
         // cut falls between words.
         iIndex = sMessage.LastIndexOf(' ', (iLength - 1), iLength);
         // A space at index 0 is ignored, which keeps the hard cut at 252. Example: a
         // 300-character message whose last space before the limit is at 240 keeps 241 characters
         // plus "..." (244 in total). The remaining 59 characters become "..." plus those 59 (62
         // characters) for the next row.
         if (iIndex > 0) { iLength = iIndex + 1; }
         sExtraMessage = "..." + sMessage.Substring(iLength, sMessage.Length - iLength);
         sMessage = sMessage.Substring(0, iLength) + "...";
      }

      // The diagnostic log receives the possibly shortened first part, not the whole message.
      Logging.DiagnosticServices.Log("[" + sUserName + "] [" + GetLogTypeName(iType) + "] " + sMessage);

      // *** if the database is not yet valid then can't add the log entry ***
      if (DatabaseServices.DB.Main == null) {
         // Before the database is open, only the diagnostic log receives entries; no event is
         // raised and no tail is written.
         return;
      }

      // *** strings must be escaped, especially apostrophes ***
      dtEvent = System.DateTime.Now;
      // The type is stored as its integer enum value. User name and message go through StringToSql
      // for quoting.
      sQuery = "INSERT INTO event_log (date_time, type, user_name, message) "
             + "VALUES ("
                + DatabaseServices.DB.Main.Convert.DateTimeToSql(dtEvent)
                + ", " + Convert.ToInt32(iType).ToString()
                + ", " + DatabaseServices.DB.Main.Convert.StringToSql(sUserName)
                + ", " + DatabaseServices.DB.Main.Convert.StringToSql(sMessage)
             + ")"
      ;

      // *** stop if the log entry could not be added ***
      if (DatabaseServices.DB.Main?.SqlExecute(sQuery) <= 0) {
         // When the insert fails, the cut-off remainder is not written either.
         return;
      }


      // *** provide notification that a log event has been added ***
      if (LogEntryAddedEvent != null) {
         // Subscribers receive the same timestamp and text that were stored, together with the
         // caller's delay flag.
         LogEntryAddedEvent.Invoke(null,
            new Logging.EventArgsLog(dtEvent, sUserName, iType, sMessage, delayEventLogTableUpdate));
      }


      // *** continue to add to the log the remainder of the message that was cut off ***
      if (sExtraMessage.Length > 0) {
         // The tail is written as its own entry and is split again if still longer than 255. This
         // call leaves the delay flag at its default of false.
         LogServices.Write(sUserName, iType, sExtraMessage);
      }
   }//Write

}//class
}//namespace
