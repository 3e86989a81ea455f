/*
 * Handles exceptions that reach the WPF dispatcher unhandled, for the whole process. The
 * constructor subscribes the handler. The handler writes the failure to the log in several forms,
 * shows the user the log name, and then ends the process with exit code 1, so a UI exception that
 * reaches the dispatcher never leaves the application running.
 */
using System;
using System.Diagnostics;
using System.Windows;
using Timer = System.Windows.Forms.Timer;
using AgilityFramework;
using System.Reflection;
using System.Windows.Threading;
using AgilityLog;
using System.Text;

namespace Agility.Desktop
{
    /// <summary>
    ///     Lógica de interacción para App.xaml
    /// </summary>
    public sealed partial class DesktopApplication : Application
    {
        public DesktopApplication()
        {
            // Subscribed at construction, so it covers everything dispatched after the application
            // object exists.
            DispatcherUnhandledException += App_DispatcherUnhandledException;
        }

        private void App_Startup(object sender, StartupEventArgs e)
        {
        }

        private void App_DispatcherUnhandledException(object sender, DispatcherUnhandledExceptionEventArgs e)
        {
            var ex = e.Exception;

            // The full exception text and the stack trace are stored as Base64 of their UTF-8
            // bytes, while the message stays plain, so the first and last parts must be decoded
            // before they can be read.
            var data = string.Format("Sender: {0} \r\n \r\n Mensaje_1: {1} \r\n \r\n Mensaje_2: {2} \r\n \r\n Stack: {3}"
                , sender.ToString(), Convert.ToBase64String(Encoding.UTF8.GetBytes(ex.ToString())), ex.Message
                , Convert.ToBase64String(Encoding.UTF8.GetBytes(ex.StackTrace)));
            var log = new Log(Log.AgilityApplication.MenuAgility, false, null, string.Empty);
            log.LogError(Assembly.GetExecutingAssembly().GetName().Name, nameof(App_DispatcherUnhandledException), data);
            log.LogMyEvent(Assembly.GetExecutingAssembly().GetName().Name, nameof(App_DispatcherUnhandledException)
                , ex, Log.LogSeverity.Failure);
            AgilityUiTheme.Windows.MessageBox.Show(string.Format("Ocurrió un problema no esperado. Se ha generado el log '{0}' y el archivo" +
                                                                 " 'Crash.dmp' para uso de soporte técnico. La aplicación se reiniciará automaticamente" +
                                                                 ".", log.LastLogName), "Error inesperado", MessageBoxButton.OK, MessageBoxImage.Error);
            log.LogFatal(Assembly.GetExecutingAssembly().GetName().Name,
                "Fin de ejecución de " + Assembly.GetExecutingAssembly().GetName().Name
                , "La aplicción fué cerrada debido a un error inesperado.");
            // Marking the exception handled skips WPF's default crash path, and
            // Environment.Exit(1) then ends the process with code 1.
            e.Handled = true;
            Environment.Exit(1);
        }
    }
}
