using System;

namespace AgilityLog
{
    public interface ILog
    {
        void LogFile(string path);

        void LogStart();

        void LogTrace(string source, string title, string message);

        void LogInfo(string source, string title, string message);

        void LogError(string source, string title, string message);

        void LogDebug(string source, string title, string message);

        void LogMyEvent(string source, string title, Exception exception, Log.LogSeverity severity = Log.LogSeverity.Error);
    }
}
