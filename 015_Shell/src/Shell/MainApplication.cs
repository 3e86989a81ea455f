/*
 * WPF application entry point that loads the startup window and turns any unhandled UI-thread
 * exception into a report, a log entry and a controlled exit. Main builds the app, whose
 * constructor registers the crash handler and sets two runtime switches, then loads the markup and
 * runs the dispatcher loop.
 */
namespace Shell
{
    public sealed class MainApplication : System.Windows.Application
    {
        private bool contentLoaded; // InitializeComponent guard

        public MainApplication()
        {
            // Registered in the constructor, before Run starts the dispatcher loop, so exceptions
            // from the startup window are caught here.
            DispatcherUnhandledException += OnDispatcherUnhandledException;
            // AppContext switches are set before any window code runs, so that code sees them.
            System.AppContext.SetSwitch(StackGuard.bi(1770920927), true);
            System.AppContext.SetSwitch(StackGuard.bi(1770920855), true);
        }

        private void OnDispatcherUnhandledException(object sender, System.Windows.Threading.DispatcherUnhandledExceptionEventArgs e)
        {
            var lang = StackGuard.bi(1770920782);
            var logger = new AgilityLog.Log(AgilityLog.Log.AgilityApplication.RunAgility, false, null, string.Empty);
            var exception = e.Exception;
            AgilityFramework.Playback.ControlRoomConnection.UpdateStatus(StackGuard.bi(1770920824) + exception.Message, false);
            // The exception text and stack trace are Base64-encoded from UTF-8, so their line
            // breaks stay inside one log field.
            var details = string.Format(StackGuard.bi(1770920729), sender.ToString(),
                System.Convert.ToBase64String(System.Text.Encoding.UTF8.GetBytes(exception.ToString())), exception.Message,
                System.Convert.ToBase64String(System.Text.Encoding.UTF8.GetBytes(exception.StackTrace)));
            logger.LogError(StackGuard.bi(1770920702), StackGuard.bi(1770920599), details);
            // Read after LogError so the message box can name the log file just written.
            var logName = logger.LastLogName;
            AgilityUiTheme.Windows.MessageBox.Show(string.Format(AgilityLanguage.LanguageManager.GetString(StackGuard.bi(1770920625)),
                logName, StackGuard.bi(1770920533), StackGuard.bi(1770920567), StackGuard.bi(1770920549), lang),
                StackGuard.bi(1770920567), System.Windows.MessageBoxButton.OK, System.Windows.MessageBoxImage.Hand);
            logger.LogFatal(StackGuard.bi(1770920702), StackGuard.bi(1770920470), StackGuard.bi(1770920507));
            // Marking it handled stops WPF's default crash handling; Shutdown then exits with code
            // 1 so the failure is visible to the caller.
            e.Handled = true;
            System.Windows.Application.Current.Shutdown(exitCode: 1);
        }

        [global::System.Diagnostics.DebuggerNonUserCodeAttribute()]
        [global::System.CodeDom.Compiler.GeneratedCodeAttribute("PresentationBuildTasks", "4.0.0.0")]
        public void InitializeComponent() {
            if (contentLoaded) { return; }
            contentLoaded = true;
            this.StartupUri = new System.Uri(StackGuard.bi(1770920393), System.UriKind.Relative);
            var resourceLocater = new System.Uri(StackGuard.bi(1770920435), System.UriKind.Relative);
            #pragma warning disable 612, 618
            System.Windows.Application.LoadComponent(this, resourceLocater);
            #pragma warning restore 612, 618
        }

        [global::System.Diagnostics.DebuggerNonUserCodeAttribute()]
        [global::System.CodeDom.Compiler.GeneratedCodeAttribute("PresentationBuildTasks", "4.0.0.0")]
        [global::System.STAThreadAttribute()]
        public static void Main() {
            MainApplication app = new MainApplication();
            // The markup must load before Run so the startup URI is set when the loop begins.
            app.InitializeComponent();
            app.Run();
        }
    }
}
