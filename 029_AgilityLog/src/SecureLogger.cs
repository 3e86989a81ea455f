using System;

namespace AgilityLog
{
    /// <summary>
    /// Writes a trace entry without letting a missing log or a failed write reach the caller.
    /// </summary>
    public static class SecureLogger
    {
        public static void LogTraceSafe(ILog log, string source, string title, string message)
        {
            try
            {
                log?.LogTrace(source, title, message);
            }
            catch (Exception)
            {
            }
        }
    }
}
