/*
 * Diagnostic logging severities, with implicit values rising from 0 for Trace to 5 for Fatal.
 */
namespace Logging
{
    public enum DiagnosticLoggingLevels
    {
        Trace,
        Debug,
        Info,
        Warn,
        Error,
        Fatal
    }
}
