using System;
using System.Diagnostics;
using System.Globalization;
using System.IO;

namespace AgilityLog
{
    /// <summary>
    /// Log of one application: one file per application and day in the "Logs" folder under the given
    /// folder (or the program's base directory). An entry is one line
    /// "[yyyy-MM-dd HH:mm:ss.fff pid application Level] source | title | message"; the lines of a
    /// multi-line message follow their entry.
    /// </summary>
    public class Log : ILog
    {
        public enum AgilityApplication
        {
            System,
            RunAgility,
            MenuAgility,
            AgilityIntercommunication,
            AgilityDde,
            AgilityAutomatizer,
            AgilityLogViewer,
            AuxiliaryTools,
            StandaloneUpdater
        }

        public enum LogSeverity
        {
            Trace,
            Debug,
            Information,
            Success,
            Warning,
            Error,
            Failure,
            Critical,
            critical,
            CatastrophicFailure,
            internalexception
        }

        private static readonly object WriteLock = new object();
        private static Log current;

        private readonly AgilityApplication application;
        private readonly bool multiInstance;
        private readonly string folder;
        private readonly string name;
        private string fixedFile;

        public Log() : this(AgilityApplication.System, false, null, string.Empty)
        {
        }

        public Log(AgilityApplication application, bool multiInstance = false, string folder = null, string name = "")
        {
            this.application = application;
            this.multiInstance = multiInstance;
            this.folder = Path.Combine(string.IsNullOrEmpty(folder) ? AppDomain.CurrentDomain.BaseDirectory : folder, "Logs");
            this.name = string.IsNullOrEmpty(name) ? application.ToString() : name;
            current = this;
        }

        /// <summary>Path of the file last written.</summary>
        public string LastLogName { get; private set; }

        public void LogFile(string path) => fixedFile = path;

        public void LogStart() => Write(LogSeverity.Information, "Start", application.ToString(), "Application started");

        public void LogTrace(string source, string title, string message) => Write(LogSeverity.Trace, source, title, message);

        public void LogInfo(string source, string title, string message) => Write(LogSeverity.Information, source, title, message);

        public void LogDebug(string source, string title, string message) => Write(LogSeverity.Debug, source, title, message);

        public void LogError(string source, string title, string message) => Write(LogSeverity.Error, source, title, message);

        public void LogFatal(string source, string title, string message) => Write(LogSeverity.CatastrophicFailure, source, title, message);

        public void LogMyEvent(string source, string title, Exception exception, LogSeverity severity = LogSeverity.Error)
            => Write(severity, source, title, exception?.ToString());

        public static void LogEvent(string SourceMethod, string Title, string Message = "", LogSeverity severity = LogSeverity.Information, string details = "")
            => Current.Write(severity, SourceMethod, Title, string.IsNullOrEmpty(details) ? Message : Message + " " + details);

        public static void LogEvent(string SourceMethod, string Title, Exception Message, LogSeverity severity = LogSeverity.Error, string details = "")
            => LogEvent(SourceMethod, Title, Message?.ToString(), severity, details);

        public static void StaticError(string source, string title, string message, string details = "")
            => LogEvent(source, title, message, LogSeverity.Error, details);

        private static Log Current => current ?? new Log();

        private void Write(LogSeverity severity, string source, string title, string message)
        {
            string file = fixedFile ?? Path.Combine(folder, string.Format(CultureInfo.InvariantCulture, "{0}{1}_{2:yyyyMMdd}.log",
                name, multiInstance ? "_" + Process.GetCurrentProcess().Id : string.Empty, DateTime.Now));
            string line = string.Format(CultureInfo.InvariantCulture, "[{0:yyyy-MM-dd HH:mm:ss.fff} {1} {2} {3}] {4} | {5} | {6}",
                DateTime.Now, Process.GetCurrentProcess().Id, application, severity, source, title, message);
            lock (WriteLock)
            {
                Directory.CreateDirectory(Path.GetDirectoryName(file));
                File.AppendAllText(file, line + Environment.NewLine);
                LastLogName = file;
            }
        }
    }
}
