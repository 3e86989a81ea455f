using System.Diagnostics;
using System.Drawing;
using System.Windows.Forms;
using AgilityRecorderComponents.Playback;

namespace AgilityRecorderComponents.Utility
{
    /// <summary>
    /// Notifications shown from the notification area, and the player they belong to.
    /// </summary>
    public static class NotificationManager
    {
        private static NotifyIcon notifyIcon;

        /// <summary>
        /// Playback control of the running player.
        /// </summary>
        public static UcPlayback PlaybackInstance { get; set; }

        public static void ShowWindowsNotification(string message, ToolTipIcon icon, int timeout)
        {
            if (notifyIcon == null)
            {
                notifyIcon = new NotifyIcon
                {
                    Icon = Icon.ExtractAssociatedIcon(Process.GetCurrentProcess().MainModule.FileName),
                    Text = Process.GetCurrentProcess().ProcessName,
                    Visible = true
                };
            }
            notifyIcon.BalloonTipText = message;
            notifyIcon.BalloonTipIcon = icon;
            notifyIcon.ShowBalloonTip(timeout);
        }

        /// <summary>
        /// Removes the notification icon.
        /// </summary>
        public static void Dispose()
        {
            if (notifyIcon == null)
                return;
            notifyIcon.Visible = false;
            notifyIcon.Dispose();
            notifyIcon = null;
        }
    }
}
