using AgilityLog;

namespace AgilityFramework.Playback {
    /// <summary>
    /// Status of the running automation, as reported to the Control Room.
    /// </summary>
    public static class ControlRoomConnection {
        public static void UpdateStatus(string message, bool status) {
            Log.LogEvent(nameof(UpdateStatus), Global.AutomationName ?? string.Empty, message,
                status ? Log.LogSeverity.Information : Log.LogSeverity.Error);
        }
    }
}
