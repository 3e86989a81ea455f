/*
 * Catches exceptions that escape to the WPF dispatcher and turns them into a logged, user-visible
 * shutdown. The handler reports the message to the control room connection, writes an error entry
 * with the exception text and stack trace, shows a localized message that names the log file,
 * writes a fatal entry, and then ends the application with exit code 1.
 */
using System;
using System.Data;
using System.Windows;
using AgilityLanguage;
using AgilityFramework.Playback;
using System.Text;
using AgilityLog;

namespace AgilityLogViewer
{
    /// <summary>
    /// Interaction logic for App.xaml
    /// </summary>
    public partial class App : Application
    {
        public App()
        {
            // The handler is attached in the constructor, so it covers exceptions from the first
            // work the dispatcher runs.
            this.DispatcherUnhandledException += App_DispatcherUnhandledException;
            AppContext.SetSwitch("Switch.System.Security.Cryptography.Xml.UseInsecureHashAlgorithms", true);
            AppContext.SetSwitch("Switch.System.Security.Cryptography.Pkcs.UseInsecureHashAlgorithms", true);
        }

        private void App_DispatcherUnhandledException(object sender, System.Windows.Threading.DispatcherUnhandledExceptionEventArgs e)
        {
            string title = "Unknown";
            var logger = new Log(Log.AgilityApplication.AgilityLogViewer, false, null, "");
            Exception exception = e.Exception;
            ControlRoomConnection.UpdateStatus("Unrecoverable exception:" + exception.Message, false);
            // The placeholders are out of order: {0} is the sender, {2} the message, {1} the full
            // exception text and {3} the stack trace. Base64 keeps the tabs and newlines in those
            // texts from breaking the tab-separated entry.
            string requestInfo = string.Format("Sender: {0}\tException message: {2}\tException details (base64): {1}\tStack trace (base64): {3}"
                , new object[]
                {

                    sender.ToString(),
                    Convert.ToBase64String(Encoding.UTF8.GetBytes(exception.ToString())),
                    exception.Message,
                    Convert.ToBase64String(Encoding.UTF8.GetBytes(exception.StackTrace))
                });

            logger.LogError("App_DispatcherUnhandledException", "Unrecoverable exception", requestInfo);
            string archivoLog = logger.LastLogName;

            // The localized template gets the log file name as its first argument and the title,
            // which stays "Unknown", as its last.
            MessageBox.Show(string.Format(LanguageManager.GetString("Global_Errors_UnexpectedError"), archivoLog, "soporte@helpdesk.example", "Agility Log Viewer", "Pelsara", title), "Agility Log Viewer", MessageBoxButton.OK, MessageBoxImage.Hand);
            logger.LogFatal("App_DispatcherUnhandledException", "Error code 1", "Shutting down Agility Log Viewer with error code 1");

            // Marking the exception handled stops the default WPF crash handling, so the shutdown
            // with code 1 below is how the application ends.
            e.Handled = true;
            Current.Shutdown(1);
        }
    }
}
