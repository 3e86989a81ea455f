/*
 * A WPF user control that signs a user in to and out of a control room through the shared
 * AuthControlRoom instance, and keeps the form's fields, checkboxes and buttons in step with the
 * result. The constructor reads stored credentials and fills the email, and with auto login also
 * the password, from them or from a per-user registry value. Login and Logout mark the control as
 * not Bussy, show the busy indicator, call the auth object and then swap the connect and
 * disconnect buttons. A successful login raises ControlRoomLoginSuccess and then runs
 * ValidateControlRoomLogin. ValidateControlRoomLogin must run before Login, Logout or the
 * preferences button, because they dereference the connection it stores.
 */
using AgilityDataManagement.Models.User;
using AgilityFramework;
using AgilityLanguage;
using AgilityLog;
using AgilityUiTheme.Windows;
using System.ComponentModel;
using System.Runtime.CompilerServices;
using System.Threading.Tasks;
using System.Windows;
using System.Windows.Controls;
using System.Windows.Input;
using MessageBox = AgilityUiTheme.Windows.MessageBox;

namespace AgilityLogin
{
    /// <summary>
    /// ControlRoomLogin class
    /// </summary>
    public partial class ControlRoomLogin : UserControl, INotifyPropertyChanged
    {
        /// <summary>
        /// Initializes a new instance of the <see cref="ControlRoomLogin"/> class.
        /// </summary>
        public ControlRoomLogin()
        {
            InitializeComponent();
            // Points bindings in the markup at this control's own properties, such as Email, Bussy
            // and the OAuth flags.
            DataContext = this;
            ControlRoom = new ControlRoomConnection();

            // The instance comes from a singleton helper, so credential state is shared with other
            // users of AuthControlRoom. ReadCredentials must run before AutoLogin, Remember,
            // UserName and Password are read below.
            _auth = SingletonHelper<AuthControlRoom>.Instance;
            _auth.ReadCredentials();

            autoLoginCheckBox.IsChecked = _auth.AutoLogin;
            // Auto login fills both email and password, Remember fills only the email, and
            // otherwise the email Login last wrote to the registry is used.
            if (_auth.AutoLogin)
            {
                Email = _auth.UserName;
                passwordBox.Password = _auth.Password;
            }
            else if (_auth.Remember)
            {
                Email = _auth.UserName;
            }
            else
            {
                // CreateSubKey opens the key or creates it under the current user. If the value is
                // absent, Email becomes an empty string rather than null.
                var key = Microsoft.Win32.Registry.CurrentUser.CreateSubKey(StringTable.cg(2110480320));
                Email = key?.GetValue(StringTable.cg(2110480345)) == null ? string.Empty : key.GetValue(StringTable.cg(2110480345)).ToString();
            }
            // Seeds ControlRoom with the pre-filled values, so it matches the form before any
            // login.
            ControlRoom.Username = Email;
            ControlRoom.Password = passwordBox.Password;
            // Calls the checkbox handler directly to match the OAuth box to the stored auto-login
            // state. If auto login is on, remember and OAuth are checked; if it is off, OAuth is
            // cleared.
            EnableOAuthOnRememberMe(null, null);
            // True marks the idle state. Login and Logout set it false while they work and back to
            // true when they finish.
            Bussy = true;
        }

        /// <summary>
        /// ControlRoomLoginSuccessEventHandler Event Handler
        /// </summary>
        public delegate void ControlRoomLoginSuccessEventHandler();

        /// <summary>
        /// ControlRoomLoginSuccessEventHandler Event
        /// </summary>
        public event ControlRoomLoginSuccessEventHandler ControlRoomLoginSuccess;

        /// <summary>
        /// Agility mode dependency property
        /// </summary>
        public static readonly DependencyProperty AgilityModeProperty =
            DependencyProperty.Register(StringTable.cg(2110479919), typeof(string), typeof(ControlRoomLogin),
                new PropertyMetadata(StringTable.cg(2110479929)));

        /// <summary>
        /// Timeout dependency property
        /// </summary>
        public static readonly DependencyProperty TimeoutProperty =
            DependencyProperty.Register(StringTable.cg(2110479884), typeof(int), typeof(ControlRoomLogin), new PropertyMetadata(10000));

        /// <summary>
        /// ControlRoomConnection
        /// </summary>
        public ControlRoomConnection ControlRoom { get; private set; }

        /// <summary>
        /// Assigned only in ValidateControlRoomLogin and null until then.
        /// </summary>
        private AgilityConnection _agilityConnection;

        /// <summary>
        /// Chooses what the Return key does: logout while true, login while false.
        /// </summary>
        private bool _isConnected;

        /// <summary>
        /// Property changed event handler
        /// </summary>
        public event PropertyChangedEventHandler PropertyChanged;

        private bool _bussy;

        /// <summary>
        /// Is busy
        /// </summary>
        public bool Bussy
        {
            get => _bussy;
            set
            {
                // Skipping equal values avoids raising PropertyChanged when nothing changed. The
                // other notifying setters below follow the same pattern.
                if (_bussy == value)
                {
                    return;
                }
                _bussy = value;
                OnPropertyChanged(StringTable.cg(2110479890));
            }
        }

        private string _email;

        /// <summary>
        /// Email
        /// </summary>
        public string Email
        {
            get => _email;
            set
            {
                if (_email == value)
                {
                    return;
                }
                _email = value;
                OnPropertyChanged(StringTable.cg(2110479974));
            }
        }

        /// <summary>
        /// OAuthenabled keeps this the opposite of IsNotOAuthEnabled. Setting either property
        /// directly does not update the other.
        /// </summary>
        private bool _isOAuthEnabled;

        /// <summary>
        /// Is OAuth enabled
        /// </summary>
        public bool IsOAuthEnabled
        {
            get => _isOAuthEnabled;
            set
            {
                if (_isOAuthEnabled == value)
                {
                    return;
                }
                _isOAuthEnabled = value;
                OnPropertyChanged(StringTable.cg(2110479978));
            }
        }

        private bool _isNotOAuthEnabled;

        /// <summary>
        /// Is not OAuth enabled
        /// </summary>
        public bool IsNotOAuthEnabled
        {
            get => _isNotOAuthEnabled;
            set
            {
                if (_isNotOAuthEnabled == value)
                {
                    return;
                }
                _isNotOAuthEnabled = value;
                OnPropertyChanged(StringTable.cg(2110479937));
            }
        }

        /// <summary>
        /// Agility mode
        /// </summary>
        public string AgilityMode
        {
            get => (string)GetValue(AgilityModeProperty);
            set => SetValue(AgilityModeProperty, value);
        }

        /// <summary>
        /// Login timeout
        /// </summary>
        public int Timeout
        {
            // Parses the stored value's text form back to int. The default is 10000, and it is
            // passed unchanged to _auth.Login.
            get => int.Parse(GetValue(TimeoutProperty).ToString());
            set => SetValue(TimeoutProperty, value);
        }

        /// <summary>
        /// Validate control room login
        /// </summary>
        /// <param name="isConnected"></param>
        /// <param name="agilityConnection"></param>
        /// <param name="controlRoom"></param>
        public void ValidateControlRoomLogin(bool isConnected, AgilityConnection agilityConnection, ControlRoomConnection controlRoom)
        {
            _isConnected = isConnected;
            // Once connected, the fields are locked, the password box is emptied, the disconnect
            // buttons replace the connect buttons and the email is recorded on the shared
            // UserAuthenticated. A false argument changes none of the controls here.
            if (isConnected)
            {
                emailTextBox.IsEnabled = false;
                Email = controlRoom.Username;
                AuthUtility.UserAuthenticated.Email = Email;
                passwordBox.IsEnabled = false;
                passwordBox.Clear();
                connectButton.Visibility = Visibility.Collapsed;
                disconnectButton.Visibility = Visibility.Visible;
                connectButtonAlt.Visibility = Visibility.Collapsed;
                disconnectButtonAlt.Visibility = Visibility.Visible;
            }
            // This runs after the Clear above, whether connected or not. With Remember or
            // AutoLogin, the password box is refilled from controlRoom.Password and the remember
            // box is checked.
            if (_auth.AutoLogin || _auth.Remember)
            {
                passwordBox.Password = controlRoom.Password;
                Email = controlRoom.Username;
                rememberCheckBox.IsChecked = true;
            }
            if (_auth.AutoLogin)
            {
                autoLoginCheckBox.IsChecked = true;
            }
            // Must precede OAuthenabled, which reads the OAuth2 preference through this
            // connection.
            _agilityConnection = agilityConnection;
            ControlRoom = controlRoom;
            OAuthenabled();
        }

        private readonly AuthControlRoom _auth;

        private async void Logout(object sender, RoutedEventArgs e)
        {
            Bussy = false;
            // Shows the indicator through the dispatcher, then waits one second before the logout
            // call.
            await Dispatcher.BeginInvoke(new System.Action(EnableLoadingIcon));
            await Task.Delay(1000);
            _auth.AgilityConnection = _agilityConnection;
            // Copies the current checkbox choices onto the shared auth object before Logout runs.
            _auth.Remember = rememberCheckBox.IsChecked.GetValueOrDefault();
            _auth.AutoLogin = autoLoginCheckBox.IsChecked.GetValueOrDefault();
            await _auth.Logout();
            // After logout, the flags return to disconnected, the fields are re-enabled and the
            // connect buttons return.
            _isConnected = false;
            ControlRoom.IsConnected = false;
            emailTextBox.IsEnabled = true;
            passwordBox.IsEnabled = true;
            connectButton.Visibility = Visibility.Visible;
            disconnectButton.Visibility = Visibility.Collapsed;
            connectButtonAlt.Visibility = Visibility.Visible;
            disconnectButtonAlt.Visibility = Visibility.Collapsed;
            await Dispatcher.BeginInvoke(new System.Action(DisableLoadingIcon));
            Bussy = true;
        }

        /// <summary>
        /// Connect to control room
        /// </summary>
        /// <param name="username"></param>
        /// <param name="password"></param>
        /// <returns></returns>
        public async Task<LoginResult> ConnectToControlRoom(string username, string password)
        {
            LoginResult result;
            // Any exception from the auth call is logged and turned into InternalError. Callers
            // get a result code instead of an exception, so the Login handler reaches its
            // InternalError message.
            try
            {
                _auth.AgilityConnection = _agilityConnection;
                // AgilityMode is lower-cased before it is passed, so a mode stored as "Cloud"
                // arrives as "cloud".
                result = await _auth.Login(username, password, rememberCheckBox.IsChecked.GetValueOrDefault(),
                    autoLoginCheckBox.IsChecked.GetValueOrDefault(), Timeout, AgilityMode.ToLower());
            }
            catch (System.Exception ex)
            {
                Log.LogEvent(StringTable.cg(2110480116), StringTable.cg(2110480073), ex, AgilityLog.Log.LogSeverity.Error);
                result = LoginResult.InternalError;
            }
            return result;
        }

        private async void Login(object sender, RoutedEventArgs e)
        {
            Bussy = false;
            await Dispatcher.BeginInvoke(new System.Action(EnableLoadingIcon));
            await Task.Delay(1000);

            // The empty-field check applies only when the OAuth2 preference is off. With OAuth2
            // on, blank email and password go on to ConnectToControlRoom.
            if (!_agilityConnection.AgilityDataManagement.AgilityConfiguration.UserSettings.Preferences.OAuth2)
            {
                if (string.IsNullOrWhiteSpace(Email) || string.IsNullOrWhiteSpace(passwordBox.Password))
                {
                    MessageBox.Show(LanguageManager.GetString(StringTable.cg(2110480356)), LanguageManager.GetErrorMessageTitle(),
                        MessageBoxButton.OK, MessageBoxImage.Hand);
                    // The early return still hides the indicator and restores Bussy, as the normal
                    // end of the method does.
                    await Dispatcher.BeginInvoke(new System.Action(DisableLoadingIcon));
                    Bussy = true;
                    return;
                }
            }

            var result = await ConnectToControlRoom(Email, passwordBox.Password);
            if (result == LoginResult.Success)
            {
                // Storing the email under the same registry value the constructor reads pre-fills
                // it next time when neither auto login nor remember is set.
                Microsoft.Win32.Registry.CurrentUser.CreateSubKey(StringTable.cg(2110480320))?.SetValue(StringTable.cg(2110480345), Email);
                ControlRoom.IsConnected = true;
                ControlRoom.Username = Email;
                ControlRoom.Password = passwordBox.Password;
                MessageBox.Show(LanguageManager.GetString(StringTable.cg(2110480180)), LanguageManager.GetString(StringTable.cg(2110480157)),
                    MessageBoxButton.OK, MessageBoxImage.Asterisk);
                // Subscribers are notified before ValidateControlRoomLogin locks the form and
                // swaps the buttons.
                ControlRoomLoginSuccess?.Invoke();
                ValidateControlRoomLogin(ControlRoom.IsConnected, _agilityConnection, ControlRoom);
            }
            else if (result == LoginResult.EmailPasswordWrong)
            {
                MessageBox.Show(LanguageManager.GetString(StringTable.cg(2110480251)),
                    LanguageManager.GetErrorMessageTitle(), MessageBoxButton.OK, MessageBoxImage.Hand);
            }
            else if (result == LoginResult.CannotConnect)
            {
                MessageBox.Show(LanguageManager.GetString(StringTable.cg(2110480035)),
                    LanguageManager.GetErrorMessageTitle(), MessageBoxButton.OK, MessageBoxImage.Hand);
            }
            else if (result == LoginResult.InternalError)
            {
                MessageBox.Show(LanguageManager.GetString(StringTable.cg(2110480011)),
                    LanguageManager.GetErrorMessageTitle(), MessageBoxButton.OK, MessageBoxImage.Hand);
            }

            await Dispatcher.BeginInvoke(new System.Action(DisableLoadingIcon));
            Bussy = true;
        }

        private void ControlRoomLogin_KeyUp(object sender, KeyEventArgs e)
        {
            // Only the Return key acts. It logs out when connected and logs in otherwise, passing
            // nulls because neither handler reads sender or args.
            if (e.Key != Key.Return)
            {
                return;
            }

            if (_isConnected)
            {
                Logout(null, null);
                return;
            }

            Login(null, null);
        }

        private void EnableOAuthOnRememberMe(object sender, RoutedEventArgs e)
        {
            // Checking auto login also checks remember and OAuth. Unchecking auto login clears
            // only OAuth and leaves remember as it is.
            if (autoLoginCheckBox.IsChecked.GetValueOrDefault())
            {
                rememberCheckBox.IsChecked = true;
                oauthCheckBox.IsChecked = true;
                return;
            }

            oauthCheckBox.IsChecked = false;
        }

        private void EnableOAuthOnAutoLogOn(object sender, RoutedEventArgs e)
        {
            // Checking OAuth also checks auto login and remember. Unchecking it clears auto login.
            if (oauthCheckBox.IsChecked.GetValueOrDefault())
            {
                autoLoginCheckBox.IsChecked = true;
                rememberCheckBox.IsChecked = true;
                return;
            }

            autoLoginCheckBox.IsChecked = false;
        }

        private void DisableAutoLogOnOnFail(object sender, RoutedEventArgs e)
        {
            // Compared with false so that an indeterminate null state clears nothing. Unchecking
            // remember clears auto login and OAuth, so neither stays checked without it.
            if (rememberCheckBox.IsChecked == false)
            {
                autoLoginCheckBox.IsChecked = false;
                oauthCheckBox.IsChecked = false;
            }
        }

        /// <summary>
        /// Trigered when preferences button is clicked
        /// </summary>
        /// <param name="sender"></param>
        /// <param name="e"></param>
        private void Button_Preferences_Click(object sender, RoutedEventArgs e)
        {
            // ShowDialog blocks until the preferences window closes, so AnyItemChanged is read
            // after the user is done.
            PreferencesWindow preferencesWindow = new PreferencesWindow(_agilityConnection.AgilityDataManagement);
            preferencesWindow.ShowDialog();
            if (preferencesWindow.AnyItemChanged)
            {
                _agilityConnection.AgilityDataManagement.Refresh();
                // Recreates the shared user if it is null, so the preferences assignment below has
                // an object to write to.
                if (AuthUtility.UserAuthenticated == null) { AuthUtility.UserAuthenticated = new AgilityDataManagement.Models.User.User(); }
                AuthUtility.UserAuthenticated.Preferences = _agilityConnection.AgilityDataManagement.AgilityConfiguration.UserSettings.Preferences;
            }
            // Preferences are saved and the OAuth flags refreshed even when nothing changed in the
            // dialog.
            _auth.SavePreferences();
            OAuthenabled();
        }

        /// <summary>
        /// Check on change function
        /// </summary>
        /// <param name="propertyName"></param>
        protected void OnPropertyChanged([CallerMemberName] string propertyName = null)
        {
            PropertyChanged?.Invoke(this, new PropertyChangedEventArgs(propertyName));
        }

        private void OAuthenabled()
        {
            // Throws if ValidateControlRoomLogin has not yet supplied the connection.
            IsOAuthEnabled = _agilityConnection.AgilityDataManagement
                .AgilityConfiguration.UserSettings.Preferences.OAuth2;
            IsNotOAuthEnabled = !IsOAuthEnabled;
        }

        /// <summary>
        /// Cancels a pending login attempt
        /// </summary>
        internal void ResetSession()
        {
            // Hands cancellation to the shared auth object. The form's busy state and buttons are
            // left untouched.
            _auth.CancelLoginAttempt();
        }

        /// <summary>
        /// Login and Logout run this and DisableLoadingIcon through Dispatcher.BeginInvoke and
        /// await the returned operation.
        /// </summary>
        private void EnableLoadingIcon()
        {
            busyIndicator.Visibility = Visibility.Visible;
        }

        private void DisableLoadingIcon()
        {
            busyIndicator.Visibility = Visibility.Collapsed;
        }
    }
}
