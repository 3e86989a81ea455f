/*
 * Catches any exception left unhandled on the UI dispatcher, records it through the Log class at
 * error, critical and fatal levels, shows the user where the log file is, and then ends the
 * process with exit code 1.
 */
using AgilityLog;
using System;
using System.Data;
using System.Diagnostics;
using System.Text;
using System.Windows;

namespace Menu_Agility
{
    /// <summary>
    /// Logica de interacción para App.xaml
    /// </summary>
    public partial class App : Application
    {
        public App()
        {
            // Subscribing in the constructor puts the handler in place before the Startup event
            // fires.
            DispatcherUnhandledException += App_DispatcherUnhandledException;
        }
        void Application_Startup(object sender, StartupEventArgs e)
        {
        }

        void App_DispatcherUnhandledException(object sender, System.Windows.Threading.DispatcherUnhandledExceptionEventArgs e)
        {
            Exception ex = e.Exception;

            // The placeholders are filled out of argument order: {1} is the full exception text
            // and {3} is the stack trace, both Base64 of UTF-8, so their newlines and tabs cannot
            // split the tab-separated entry.
            string errorMessage = string.Format("Sender: {0}\tException message: {2}\tException details (base64): {1}\tStack trace (base64): {3}",
                sender.ToString(),
                Convert.ToBase64String(Encoding.UTF8.GetBytes(ex.ToString())),
                ex.Message,
                Convert.ToBase64String(Encoding.UTF8.GetBytes(ex.StackTrace)));

            Log log = new Log();
            log.LogError("App_DispatcherUnhandledException", "Unrecoverable exception", errorMessage);
            log.LogMyEvent("App_DispatcherUnhandledException", "Unrecoverable exception", ex, Log.LogSeverity.critical);
            // LastLogName is read after the log calls above.
            MessageBox.Show(string.Format("{2} has entered an unusual state. Please share the logfile at: \n'{0}'\n with {3}: {1}. {2} will now exit.", log.LastLogName, "helpdesk@supportco.example", "Menu Agility", "SupportCo"), "Menu Agility", MessageBoxButton.OK, MessageBoxImage.Error);

            log.LogFatal("App_DispatcherUnhandledException", "Error code 1", "Shutting down Menu Agility with error code 1");
            // Marking the exception handled keeps WPF's default crash handling from running, and
            // Environment.Exit then stops the process with code 1.
            e.Handled = true;
            Environment.Exit(1);
        }
    }
}
