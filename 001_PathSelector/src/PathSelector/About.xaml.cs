/*
 * Runs the Control Room sign-in for the studio and ends the process when sign-in leaves no
 * signed-in full-developer user. ConnectAsync builds the shared connection and wires the
 * AuthControlRoom singleton's logout and status events. It then lets LoadLogin try an existing
 * session or stored credentials, and opens a modal login window if that gives no full developer.
 * UserControl_LoginControl judges each attempt: it shows the user and starts a six-hour timer, or
 * it reports the problem and calls Shutdown. Outside listeners subscribe through the Add/Remove
 * methods because the events are private.
 */
#pragma warning disable CS0108, CS1591

namespace PathSelector
{
    using System;
    using System.IO;
    using System.Runtime.CompilerServices;
    using System.Text;
    using System.Threading.Tasks;
    using System.Windows;
    using System.Windows.Controls;
    using System.Windows.Input;
    using System.Windows.Shapes;
    using System.Windows.Threading;
    using AgilityFramework.Utility;
    using AgilityLanguage;
    using AgilityLog;

    public sealed partial class AuthenticationPanel : UserControl
    {
        /// <summary>
        /// Handlers of OnLoadLogin receive only the message passed to NotifySession.
        /// </summary>
        public delegate void SessionHandler(string message);

        #region Events 
        /// <summary>
        /// OnDisconnection is raised both for Control Room logouts and, in
        /// UserControl_LoginControl, with the restore-session answer.
        /// </summary>
        private event EventHandler<string> OnDisconnection;
        private event SessionHandler OnLoadLogin;
        #endregion Events  

        #region Private Field

        /// <summary>
        /// The same window name is passed to the running-instance check, to Login and to the login
        /// window.
        /// </summary>
        private static readonly string AgilityStudioNameWindow = AgilityLogin.Properties.EnumResources.AgilityStudio;

        /// <summary>
        /// Read once when the control is built and reused each time ConnectAsync makes a
        /// connection.
        /// </summary>
        private readonly string[] _addresses = AgilityFramework.AgilityConnection.GetConnectionAddresses();
        /// <summary>
        /// Started only for a full developer; its tick ends the session through the recovery path.
        /// </summary>
        private readonly DispatcherTimer _timer = new DispatcherTimer();
        /// <summary>
        /// Kept so that a login window that is still visible is closed before a new one is opened.
        /// </summary>
        private AgilityLogin.ControlRoomLoginWindow _loginWindow;
        /// <summary>
        /// Set by ConnectAsync; LoadLogin and the login flow dereference it, so ConnectAsync must
        /// run first.
        /// </summary>
        AgilityLogin.AuthControlRoom _authenticationControlRoom;
        #endregion Private Field

        public AuthenticationPanel()
        {
            this.InitializeComponent();
        }

        public void AddLogoutHandler(EventHandler<string> handler)
        {
            this.OnDisconnection += handler;
        }
        public void RemoveLogoutHandler(EventHandler<string> handler)
        {
            this.OnDisconnection -= handler;
        }
        public void AddSessionHandler(SessionHandler handler)
        {
            this.OnLoadLogin += handler;
        }
        public void RemoveSessionHandler(SessionHandler handler)
        {
            this.OnLoadLogin -= handler;
        }

        /// <summary>
        /// Tries to sign in without asking the user, in order: reuse the state seen by the
        /// running-instance check, then an automatic or menu-driven login, and otherwise just pass
        /// remembered credentials on.
        /// </summary>
        private async Task LoadLogin()
        {
            try
            {
                this._authenticationControlRoom.ReadCredentials();

                // When this check returns true, the current authentication state is judged with
                // recovery on, so a missing session leads to the restore-session prompt and exit.
                if (this._authenticationControlRoom.ValidateAnotherAgilityStudioRunning(AgilityStudioNameWindow, 15000))
                {
                    this.UserControl_LoginControl(AgilityLogin.AuthUtility.UserAuthenticated?.success ?? false, true);
                }
                else
                {
                    if (this._authenticationControlRoom.AutoLogin || this._authenticationControlRoom.GetConnectionFromMenuAgility())
                    {
                        var login = await this._authenticationControlRoom.Login(this._authenticationControlRoom.UserName, this._authenticationControlRoom.Password, this._authenticationControlRoom.Remember, this._authenticationControlRoom.AutoLogin, 15000, AgilityStudioNameWindow);
                        if (login == AgilityLogin.LoginResult.Success)
                        {
                            this.UserControl_LoginControl(true, false);
                        }
                        // Copied whether or not Login succeeded, so ControlRoomConnection, which
                        // the login window receives, holds the credentials last tried.
                        ConstantsUtility.ControlRoomConnection.Username = this._authenticationControlRoom.UserName;
                        ConstantsUtility.ControlRoomConnection.Password = this._authenticationControlRoom.Password;
                    }
                    else
                    {
                        // Remembered credentials are handed on without a login attempt.
                        if (this._authenticationControlRoom.Remember)
                        {
                            ConstantsUtility.ControlRoomConnection.Username = this._authenticationControlRoom.UserName;
                            ConstantsUtility.ControlRoomConnection.Password = this._authenticationControlRoom.Password;
                        }
                    }
                }
            }
            catch (Exception exc)
            {
                // The exception is logged and not rethrown, so ConnectAsync still reaches its own
                // authentication check.
                Log.LogEvent("Load Login Authentification", "About (UserControl_Initialized)", exc, AgilityLog.Log.LogSeverity.Error, string.Empty);
            }
        }
        public async Task ConnectAsync()
        {
            // The connection is built first because Login and the login window both read
            // ConstantsUtility.AgilityConnection.
            ConstantsUtility.AgilityConnection = new AgilityFramework.AgilityConnection(AgilityFramework.AgilityConnection.GetProxyConfiguration(out string error), _addresses, false);
            this._authenticationControlRoom = AgilityFramework.SingletonHelper<AgilityLogin.AuthControlRoom>.Instance;
            this._authenticationControlRoom.AgilityConnection = ConstantsUtility.AgilityConnection;
            this._authenticationControlRoom.OnLogout += OnDisconnectionControlRoom;
            this._authenticationControlRoom.OnSessionChange += (_sender, _tuple) =>
            {
            };
            this._authenticationControlRoom.EventSendSatusLogin += this.ShowControlLogin;
            await this.LoadLogin();

            // Any result other than a signed-in full developer opens the login window with both
            // flags false, so a failure there shows the generic error and exits.
            if (AgilityLogin.AuthUtility.UserAuthenticated?.success != true || !AgilityLogin.AuthUtility.UserAuthenticated.IsFullDeveloper)
            {
                this.ShowControlLogin(false, false);
            }
        }

        #region Private Methode And Properties 
        /// <summary>
        /// Raises OnLoadLogin for the handlers added through AddSessionHandler.
        /// </summary>
        public void NotifySession(string message)
        {
            OnLoadLogin?.Invoke(message);
        }
        /// <summary>
        /// Every branch except a signed-in full developer ends in Shutdown. Example: success true
        /// with IsFullDeveloper false shows the user-rights message and exits, while success false
        /// with StartRecoveryProcess true asks about restoring the session first.
        /// </summary>
        private void UserControl_LoginControl(bool success, bool StartRecoveryProcess)
        {
            bool isLogoutSuccess = success && AgilityLogin.AuthUtility.UserAuthenticated.IsFullDeveloper;

            if (isLogoutSuccess)
            {
                UserLabel.Content = AgilityLogin.AuthUtility.UserAuthenticated.Username;
                AgilityRecorderComponents.Utility.NotificationManager.ShowWindowsNotification($"{LanguageManager.GetString("IDS_WELCOME")} {AgilityLogin.AuthUtility.UserAuthenticated.Username}", System.Windows.Forms.ToolTipIcon.Info,
                    2000);

                // The handler is removed before it is added so that repeated successful logins
                // leave one Tick handler and one message per expiry.
                this._timer.Interval = TimeSpan.FromHours(6);
                this._timer.Tick -= this.LoginTimer_Elapsed;
                this._timer.Tick += this.LoginTimer_Elapsed;
                this._timer.Start();
            }
            else
            {
                // The user signed in but is not a full developer.
                var isRemak = success && !AgilityLogin.AuthUtility.UserAuthenticated.IsFullDeveloper;
                if (isRemak)
                {
                    AgilityUiTheme.Windows.MessageBox.Show(
                         string.Format(
                             LanguageManager.GetString("IDS_IDS_MSG_USER_CONTROL_ROOM"),
                             AgilityLogin.AuthUtility.UserAuthenticated.Username),
                         LanguageManager.GetErrorMessageTitle(),
                         MessageBoxButton.OK,
                         MessageBoxImage.Error,
                         MessageBoxResult.OK);

                    this.Shutdown();
                }
                else
                {
                    if (StartRecoveryProcess)
                    {
                        UserLabel.Content = string.Empty;

                        // Example: a random value of 123456 gives a path such as "<temp
                        // folder>\123456.html".
                        string outputPath = string.Format("{0}{1}.html", System.IO.Path.GetTempPath(), new Random().Next());
                        bool restoreSession = AgilityUiTheme.Windows.MessageBox.Show(
                            Application.Current.MainWindow,
                            LanguageManager.GetString("IDS_MSG_RESTORE_SESSION"),
                            LanguageManager.GetString("IDS_TITLE_RESTORE_SESSION"),
                            MessageBoxButton.YesNo,
                            MessageBoxImage.Warning,
                            MessageBoxResult.None,
                            0) == MessageBoxResult.Yes;
                        
                        // The Yes/No answer travels as the sender argument and the temporary path
                        // as the message, before the process exits.
                        this.OnDisconnection?.Invoke(restoreSession, outputPath);
                        this.Shutdown();
                    }
                    else
                    {
                        AgilityUiTheme.Windows.MessageBox.Show(
                            LanguageManager.GetString("IDS_ERROR_10001"),
                            LanguageManager.GetErrorMessageTitle(),
                            MessageBoxButton.OK,
                            MessageBoxImage.Error,
                            MessageBoxResult.OK);

                        this.Shutdown();
                    }
                }
            }
        }
        /// <summary>
        /// After six hours the user is told the token expired, and the recovery branch prompts and
        /// exits.
        /// </summary>
        private void LoginTimer_Elapsed(object sender, EventArgs e)
        {
            AgilityUiTheme.Windows.MessageBox.Show(
                LanguageManager.GetString("IDS_IDS_MSG_REFRESH_TOKEN_EXPIRED"),
                LanguageManager.GetErrorMessageTitle(),
                MessageBoxButton.OK,
                MessageBoxImage.Error,
                MessageBoxResult.OK);
            this.UserControl_LoginControl(false, true);
        }
        #region delegated 
        private void OnDisconnectionControlRoom(object sender, string message)
        {
            // A logout may be reported off the UI thread; Dispatcher.Invoke runs the listeners on
            // the UI thread, blocks the caller until they finish and passes this control as the
            // sender.
            this.Dispatcher.Invoke(new Action(() => this.OnDisconnection?.Invoke(this, message)));
        }

        private void ShowControlLogin(string status)
        {
            // Raised with "login" after each login and with the logout name after a logout, which asks for the login again.
            if (status != "login")
                this.Dispatcher.Invoke(new Action(() => this.ShowControlLogin(false, false)));
        }

        /// <summary>
        /// Opens a fresh modal login window and judges its outcome once it closes.
        /// </summary>
        private void ShowControlLogin(bool isAuthenticated, bool StartRecoveryProcess)
        {
            // Captured before the login window is created so that it can be written back after.
            Window tempMainWindow = Application.Current.MainWindow;

            if (this._loginWindow != null && this._loginWindow.IsVisible)
            {
                this._loginWindow.Close();
            }

            this._loginWindow = new AgilityLogin.ControlRoomLoginWindow(isAuthenticated, ConstantsUtility.AgilityConnection, ConstantsUtility.ControlRoomConnection, AgilityStudioNameWindow, 15000)
            {
                Owner = tempMainWindow
            };

            // Written back so that MainWindow stays the window captured before the login window
            // was built.
            Application.Current.MainWindow = tempMainWindow;

            // Blocks until the user closes the login window.
            this._loginWindow.ShowDialog();

            this.UserControl_LoginControl(AgilityLogin.AuthUtility.UserAuthenticated?.success ?? false, StartRecoveryProcess);

            // Reached only when UserControl_LoginControl did not already exit, and ends the
            // process if no user is signed in.
            if (AgilityLogin.AuthUtility.UserAuthenticated?.success != true)
            {
                this.Shutdown();
            }
        }

        /// <summary>
        /// Double-clicking the user name reopens the login with recovery on, so a failed login
        /// leads to the restore prompt and exit.
        /// </summary>
        private void UserLabel_MouseDoubleClick(object sender, MouseButtonEventArgs e)
        {
            this.ShowControlLogin(AgilityLogin.AuthUtility.UserAuthenticated?.success ?? false, true);
        }
        #endregion delegated 
        /// <summary>
        /// Exits with code 1; code after a Shutdown call in the caller does not run.
        /// </summary>
        private void Shutdown() => Environment.Exit(1);
        #endregion Private Methode And Properties 
    }
}
