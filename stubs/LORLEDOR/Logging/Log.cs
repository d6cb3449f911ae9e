// Stands in for Log and LogMessageSeverity of the absent LORLEDOR.Logging library, written from its
// caller (014's SettingCache): messages go to the logger set here, else to the trace listeners.
using System.Diagnostics;
using LORLEDOR.Core;

namespace LORLEDOR.Logging
{
    public enum LogMessageSeverity
    {
        Debug,
        Information,
        Warning,
        Error,
    }

    public static class Log
    {
        /// <summary>
        /// Where messages go; the InstrumentController sets its logger here.
        /// </summary>
        public static ILogger Logger { get; set; }

        public static void AddMessage(string message, LogMessageSeverity severity)
        {
            if (Logger != null)
            {
                Logger.Log(message, severity == LogMessageSeverity.Error ? LogType.Error
                    : severity == LogMessageSeverity.Warning ? LogType.Warning
                    : severity == LogMessageSeverity.Information ? LogType.Info : LogType.Debug);
                return;
            }
            Trace.WriteLine(string.Format("[{0}] {1}", severity, message));
        }
    }
}
