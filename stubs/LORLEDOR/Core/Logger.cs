// Stands in for ILogger and Logger of the absent LORLEDOR.Core library, written from their callers
// (005, 015): entries at or above the logging level go to the console and, when a path is given,
// to a file.
using System;
using System.IO;

namespace LORLEDOR.Core
{
    public interface ILogger
    {
        string FilePath { get; }

        LogType LoggingLevel { get; }

        void Log(string message, LogType level);
    }

    public class Logger : ILogger
    {
        private readonly object fileLock = new object();

        public Logger(LogType loggingLevel, string filePath)
        {
            LoggingLevel = loggingLevel;
            // A relative path lies in the application data folder.
            FilePath = string.IsNullOrEmpty(filePath) || Path.IsPathRooted(filePath)
                ? filePath
                : Utility.GetApplicationDataPath(null, filePath);
        }

        public string FilePath { get; }

        public LogType LoggingLevel { get; }

        public void Log(string message, LogType level)
        {
            if (level < LoggingLevel)
            {
                return;
            }

            string line = string.Format("{0:yyyy-MM-dd HH:mm:ss.fff} [{1}] {2}", DateTime.Now, level, message);
            Console.WriteLine(line);

            if (string.IsNullOrEmpty(FilePath))
            {
                return;
            }

            try
            {
                lock (fileLock)
                {
                    string folder = Path.GetDirectoryName(FilePath);
                    if (!string.IsNullOrEmpty(folder))
                    {
                        Directory.CreateDirectory(folder);
                    }
                    File.AppendAllText(FilePath, line + Environment.NewLine);
                }
            }
            catch (Exception)
            {
                // A log file that cannot be written must not stop the caller.
            }
        }
    }
}
