/*
 * Implements the library's ILogger by passing every message to DiagnosticServices.Log, ignoring
 * its level.
 */
using LORLEDOR.Core;

namespace ExpressDconTester
{
    public class LoggerMock : ILogger
    {
        public string FilePath { get; }
        public LogType LoggingLevel { get; }

        public void Log(string message, LogType level)
        {
            Logging.DiagnosticServices.Log(message);
        }
    }
}
