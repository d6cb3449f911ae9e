/*
 * Writes timestamped diagnostic lines to one text file per day under the user's application data
 * folder. Every write goes through Log, which does nothing until Enabled is set. Log takes a lock,
 * gets a fresh append-mode writer from GetLogFileWriter and closes it after each line.
 * GetLogFileWriter keeps the current file name and its creation time in static fields, starts a
 * new file when the calendar day changes, and prunes the oldest files whenever it starts one. The
 * level methods add a tag and filter against a level that the static constructor reads once from
 * deployment settings.
 */
using System;
using System.Text;
using System.IO;
using System.Globalization;
using Deployment;

namespace Logging
{
   public  class DiagnosticServices
   {
      private DiagnosticServices()
      {}

      static DiagnosticServices()
      {
         // If the deployment value does not parse, TryParse leaves the field at the enum's zero
         // value.
         Enum.TryParse(DeploymentServices.DiagnosticLogLoggingLevel, out DiagnosticLoggingLevel);
      }

      //Public Properties

      public static bool Enabled
      {
         get { return s_bEnabled; }
         set { s_bEnabled = value; }
      }

      //LogPath
      public static string LogPath
      {
         get
         {
            // The path is built on the first read from the application data folder and three fixed
            // subfolder names, and later reads reuse the cached string.
            if (s_sLogPath == null)
            {
               s_sLogPath = Environment.GetFolderPath(Environment.SpecialFolder.ApplicationData);
               s_sLogPath = Path.Combine(s_sLogPath, "Example Instruments");
               s_sLogPath = Path.Combine(s_sLogPath, "DortaTra");
               s_sLogPath = Path.Combine(s_sLogPath, "Diagnostics");
            }
            return s_sLogPath;
         }
      }

      //GetLogMessageFrom
      //Static method that serializes a Exception object into a string suitable for logging via the Log() method
      public static string GetLogMessageFrom(Exception exception)
      {
         StringBuilder sb = null;

         if (exception == null)
            return string.Empty;

         // Produces [TypeFullName] "Message" followed directly by the stack trace, and leaves out
         // the quoted part when the message is empty; Log later flattens the stack trace's line
         // breaks.
         sb = new StringBuilder();
         sb.Append("[");
         sb.Append(exception.GetType().FullName);
         sb.Append("]");
         if (exception.Message.Length > 0)
         {
            sb.Append(" \"");
            sb.Append(exception.Message);
            sb.Append("\"");
         }
         sb.Append(exception.StackTrace);
         return sb.ToString();
      }


      public static void
      Log (Exception exception)
      {
         Log(GetLogMessageFrom(exception));
      }

      //Log
      public static void Log (string sMessage)
      {
         StreamWriter sw = null;

         // Logging is off by default, and null or empty messages are dropped before the lock is
         // taken.
         if (!s_bEnabled)
            return;
         if (string.IsNullOrEmpty(sMessage))
            return;

         lock (lockObjectLog)
         {
            sw = GetLogFileWriter();
            if (sw == null)
               return;
            // Replacing each newline sequence with two spaces keeps every entry on one line, which
            // keeps the sortable timestamp column intact.
            sMessage = sMessage.Replace(Environment.NewLine, "  ");
            try
            {
               // Write failures are swallowed, but the finally block still closes the writer, so
               // the file is not held open between calls.
               sMessage = GetLogMessageTimestampFrom(DateTime.Now) + "  " + sMessage;
               sw.WriteLine(sMessage);
            }
            catch
            {}
            finally
            {
               if (sw != null)
               {
                  sw.Close();
                  sw.Dispose();
               }
            }
         }
      }

      //Debug logging
      public static void LogDebug(string message)
      {
         // Each level method writes only when the configured level is numerically at or below its
         // own level, so a lower configured level lets more tags through.
         if (DiagnosticLoggingLevel <= DiagnosticLoggingLevels.Debug)
            Log("[Debug] " + message);
      }

      //Error logging
      public static void LogError(string message)
      {
         if (DiagnosticLoggingLevel <= DiagnosticLoggingLevels.Error)
         {
            Log("[Error] " + message);
         }
      }

      //Fatal logging
      public static void LogFatal(string message)
      {
         if (DiagnosticLoggingLevel <= DiagnosticLoggingLevels.Fatal)
            Log("[Fatal] " + message);
      }


      //Info logging
      public static void LogInfo(string message)
      {
         if (DiagnosticLoggingLevel <= DiagnosticLoggingLevels.Info)
            Log("[Info] " + message);
      }


      //Warn logging
      public static void LogWarn(string message)
      {
         if (DiagnosticLoggingLevel <= DiagnosticLoggingLevels.Warn)
         {
            Log("[Warn] " + message);
         }
      }

      //Trace logging
      public static void LogTrace (string message)
      {
         if (DiagnosticLoggingLevel <= DiagnosticLoggingLevels.Trace)
         {
            Log("[Trace] " + message);
         }
      }


      //Private Methods

      //GetLogFileWriter
      private static StreamWriter GetLogFileWriter()
      {
         StreamWriter s = null;
         bool bNewFile = false;

         // A file name from an earlier calendar day is discarded, which forces a new dated file on
         // the first write of each day.
         if (!string.IsNullOrEmpty(s_sCurrentLogFileName))
         {
            if (DateTime.Today.CompareTo(s_dtCurrentLogFileCreationTime.Date) > 0)
               s_sCurrentLogFileName = null;
         }

         if (string.IsNullOrEmpty(s_sCurrentLogFileName))
         {
            s_dtCurrentLogFileCreationTime = DateTime.Now;
            s_sCurrentLogFileName = "Diagnostic Log " + GetLogFileTimestampFrom(s_dtCurrentLogFileCreationTime) + ".txt";
            s_sCurrentLogFileName = Path.Combine(LogPath, s_sCurrentLogFileName);
            bNewFile = true;
         }
         try
         {
            if (!Directory.Exists(LogPath))
               Directory.CreateDirectory(LogPath);

            s = new StreamWriter(s_sCurrentLogFileName, true);  //'true' means append

         }
         catch 
         {
            // If creating the folder or opening the file throws, the name and creation time are
            // reset so the next call starts over. Pruning is skipped, and the null return makes
            // Log skip this message.
            s_sCurrentLogFileName = null;
            s_dtCurrentLogFileCreationTime = DateTime.MinValue;
            bNewFile = false;
            s = null;
         }

         if (bNewFile)
         {
            try
            {
               // A negative configured limit falls back to MaxLogFiles (365).
               int iMaxLogFiles = DeploymentServices.MaxDiagnosticLogFiles;
               if (iMaxLogFiles < 0)
                  iMaxLogFiles = MaxLogFiles;
               string[] arrFilePaths = Directory.GetFiles(LogPath, "Diagnostic Log*.txt", SearchOption.TopDirectoryOnly);
               string sFilePath = null;
               int iFilesToDelete = 0;
               // The file just opened already exists and is counted, so with a limit of 365 and
               // 367 matching files, the two oldest are deleted.
               iFilesToDelete = arrFilePaths.Length - iMaxLogFiles;
               if (iFilesToDelete > 0)
               {
                  // The names embed yyyy-MM-dd, so an ordinal sort puts the oldest files first.
                  Array.Sort(arrFilePaths, StringComparer.OrdinalIgnoreCase);
                  for (int i = 0; i < iFilesToDelete; ++i)
                  {
                     // GetFiles returns paths that already include LogPath, and Path.Combine
                     // returns a rooted second argument unchanged.
                     sFilePath = Path.Combine(LogPath, arrFilePaths[i]);
                     // The current file is skipped, even when the limit alone would remove it.
                     if (!(sFilePath.Equals(s_sCurrentLogFileName, StringComparison.OrdinalIgnoreCase)))
                        File.Delete(sFilePath);
                  }
               }
            }
            catch { }
         }
         return s;
      }

      //GetLogMessageTimestampFrom
      //e.g. 06/12/2007 16:42:55.719 - 2007/06/12 4:42:55.719 PM
      //Format:  MM/dd/yyyy HH:mm:ss.fff (and no AM/PM)   /*Critical: Column must sort properly with substrings*/
      private static string GetLogMessageTimestampFrom (DateTime dtTime)
      {
         return dtTime.ToString("MM/dd/yyyy HH:mm:ss.fff", CultureInfo.InvariantCulture);
      }

      //GetLogFileTimestampFrom
      private static string GetLogFileTimestampFrom(DateTime dtTime)
      {
         return dtTime.ToString("yyyy\\-MM\\-dd", CultureInfo.InvariantCulture);
      }


      //Public Constants
      public const int MaxLogFiles = 365;

      //Private Member Variables
      private static bool s_bEnabled = false;
      private static string s_sLogPath;
      private static readonly Object lockObjectLog = new Object();
      private static string s_sCurrentLogFileName;
      private static DateTime s_dtCurrentLogFileCreationTime; 
      private static DiagnosticLoggingLevels DiagnosticLoggingLevel;
   }
}
