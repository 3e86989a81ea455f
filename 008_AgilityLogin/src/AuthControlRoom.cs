/*
 * Signs the user in and out and keeps the session checked in the background. Login either posts
 * credentials to the server or runs an OAuth2 flow, stores the resulting User in
 * AuthUtility.UserAuthenticated and the configuration, and starts ValidateOtherSessionTask, which
 * polls the server with the bearer token until it logs out. Credentials go to a hidden five-line
 * remember file that ReadCredentials reads back. A second running instance can take the signed-in
 * user from the first over a named pipe answered by ProcessPipeAction, or from an encrypted config
 * file when the pipe does not answer.
 */
using AgilityDataManagement.Models.User;
using AgilityFramework;
using AgilityFramework.PipeManager;
using AgilityFramework.Utility;
using AgilityLanguage;
using AgilityLog;
using AgilityOAuth2;
using AgilityPipeServer;
using AgilityTransversal.Cryptograpy;
using AgilityUiTheme.Windows;
using AgilityLogin.Properties;
using Newtonsoft.Json;
using System;
using System.Collections.Generic;
using System.Diagnostics;
using System.IO;
using System.Linq;
using System.Text;
using System.Threading;
using System.Threading.Tasks;

namespace AgilityLogin
{
    /// <summary>
    /// Login, ValidateAnotherAgilityStudioRunning, Logout and the background check all share the
    /// fields below, and each of the first two replaces any running check with a new one.
    /// </summary>
    public class AuthControlRoom
    {
        /// <summary>
        /// Created only when Login runs for the AgilityStudio source; ProcessPipeAction answers
        /// through it.
        /// </summary>
        private PipeServer _pipeServer;
        public delegate void ControlStatusLogin(string status);
        public event EventHandler<string> OnLogout;
        /// <summary>
        /// Item1 is the alert level raised by the session check: 1 after more than a minute without
        /// a successful check, 2 from three minutes, 3 past five minutes just before logout; Item2
        /// is the localized message.
        /// </summary>
        public event EventHandler<Tuple<int, string>> OnSessionChange;

        public AgilityConnection AgilityConnection { get; set; }
        public string UserName { get; set; }
        /// <summary>
        /// Held in plain text; it is filled from the remember file, the menu pipe or the caller,
        /// and written back to the remember file on logout.
        /// </summary>
        public string Password { get; set; }
        public bool Remember { get; set; }
        public bool AutoLogin { get; set; }
        public string Language { get; set; }
        public string ConnectionAddress => AgilityConnection.ConnectionAddress;
        /// <summary>
        /// Set when a check starts and after each successful token check; every alert threshold in
        /// ValidateOtherSessionTask is measured from it.
        /// </summary>
        private DateTime LastSessionActiveTime { get; set; }

        /// <summary>
        /// Holds the whole User encrypted, so another instance can read it when the login pipe does
        /// not answer.
        /// </summary>
        private string CredentialsConfigFilePath { get; } = $@"{Environment.GetFolderPath(Environment.SpecialFolder.LocalApplicationData)}\{AppDomain.CurrentDomain.FriendlyName}\u002Ejson";
        private Task _taskControlSession;
        /// <summary>
        /// Replaced each time a session check starts; cancelling it stops the running
        /// ValidateOtherSessionTask at its next loop head.
        /// </summary>
        private CancellationTokenSource _tokenControlSessionSource;
        /// <summary>
        /// Set only while an OAuth2 login is awaited, so CancelLoginAttempt can abort it; it is
        /// disposed and nulled right after.
        /// </summary>
        private CancellationTokenSource _tokenSource;
        /// <summary>
        /// Private invocation list behind EventSendSatusLogin; it receives "login" on a successful
        /// login and EnumResources.Logout from the public Logout.
        /// </summary>
        private ControlStatusLogin StatusLogin;
        /// <summary>
        /// Runs the message pipe started in StartListeningLoginPipe and holds the status flag that
        /// the constructor's handler keeps in step.
        /// </summary>
        private readonly PipeServerInit _pipeServerInit = new PipeServerInit(new Log(Log.AgilityApplication.AgilityAutomatizer));
        
        // The login status pipe answers what the last status told: "login" or the logout.
        public AuthControlRoom() { StatusLogin += status => _pipeServerInit._currentStatusLogin = status == "login"; }

        /// <summary>
        /// Outside subscribers join the same invocation list as the constructor's handler, so one
        /// Invoke reaches both the pipe status and the UI.
        /// </summary>
        public event ControlStatusLogin EventSendSatusLogin
        {
            add { StatusLogin += value; }
            remove { StatusLogin -= value; }
        }

        /// <summary>
        /// Returns CannotConnect when the server cannot be reached or OAuth2 fails, InternalError
        /// on any exception, EmailPasswordWrong when no successful user is stored, and Success
        /// otherwise. On success it also starts the session check, the login pipe for
        /// AgilityStudio, and saves and rereads the remember file; waitTime is the pause in
        /// milliseconds between checks.
        /// </summary>
        public async Task<LoginResult> Login(string username, string password, bool remember, bool autoLogin, int waitTime, string source)
        {
            // Clear User
            AuthUtility.UserAuthenticated = null;

            try
            {
                // The OAuth2 preference in the stored settings chooses the flow.
                if (!(AgilityConnection.AgilityDataManagement.AgilityConfiguration.UserSettings.Preferences.OAuth2))
                {
                    // The plain flow returns only CannotConnect or Success; a rejected password
                    // shows up later as an unsuccessful stored user.
                    if (Login(username, password, source) == LoginResult.CannotConnect)
                        return LoginResult.CannotConnect;
                }
                else
                {
                    // Kept in a field so CancelLoginAttempt can cancel the awaited OAuth2 calls
                    // from another thread.
                    _tokenSource = new CancellationTokenSource();

                    OAuth2Service oauth2 = new OAuth2Service(AgilityConnection, _tokenSource);
                    User result;

                    // Auto login reuses the saved token; otherwise a failed placeholder makes the
                    // interactive login below run.
                    if (autoLogin)
                    {
                        result = await oauth2.ReLoginAsync(source, AgilityConnection.AgilityDataManagement.AgilityConfiguration.UserSettings.Token);
                    }
                    else
                    {
                        result = new User { success = false };
                    }


                    if (!result.success)
                    {
                        // This runs before every interactive OAuth2 login, including when no
                        // relogin was tried.
                        MessageBox.Show(LanguageManager.GetString("InformingTokenExpired"), LanguageManager.GetString("login"), System.Windows.MessageBoxButton.OK, System.Windows.MessageBoxImage.Information);
                        // A fresh visitor id is used for each attempt, and the username is sent as
                        // a SHA-1 hash rather than in plain form.
                        string visitorId = Guid.NewGuid().ToString();
                        string usernameHash = HashGenerator.ComputeSha1Hash(username);
                        result = await oauth2.LoginAsync(source, visitorId, usernameHash);
                    }

                    _tokenSource?.Dispose();
                    _tokenSource = null;

                    // The new User takes the local preferences and replaces UserSettings, which is
                    // saved even when the login failed.
                    var preferences = AgilityConnection.AgilityDataManagement.AgilityConfiguration.UserSettings.Preferences;

                    AuthUtility.UserAuthenticated = result;
                    AuthUtility.UserAuthenticated.Preferences = preferences;

                    AgilityConnection.AgilityDataManagement.AgilityConfiguration.UserSettings = AuthUtility.UserAuthenticated;
                    AgilityConnection.AgilityDataManagement.SaveToConfigurationFile();

                    // After the save, so a failed result is still stored before returning.
                    if (!result.success)
                    {
                        Log.LogEvent(EnumResources.Access, "login", result.error + "LoginSweetWaitSecondsTryAgain", Log.LogSeverity.Warning);
                        return LoginResult.CannotConnect;
                    }

                    Log.LogEvent(EnumResources.Access, "login", AuthUtility.UserAuthenticated.Username + "LoginAuthCompleted", Log.LogSeverity.Warning);

                    StatusLogin?.Invoke("login");
                    oauth2 = null;
                }
            }
            catch (Exception e)
            {
                Log.LogEvent(EnumResources.Access, "login", e, Log.LogSeverity.Error);
                return LoginResult.InternalError;
            }

            // This catches the plain flow where the server answered but rejected the user.
            if (AuthUtility.UserAuthenticated is null || !AuthUtility.UserAuthenticated.success)
            {
                return LoginResult.EmailPasswordWrong;
            }

            // Setup 
            LastSessionActiveTime = DateTime.Now;

            // Validate other session
            {
                // The previous check is cancelled and disposed before a new source is made, so the
                // older loop stops at its next pass.
                if (_tokenControlSessionSource != null)
                {
                    if (!_tokenControlSessionSource.IsCancellationRequested)
                        _tokenControlSessionSource.Cancel();
                    _tokenControlSessionSource.Dispose();
                }

                _tokenControlSessionSource = new CancellationTokenSource();

                // The lambda reads the field when it runs, and passes that token to the check.
                _taskControlSession = Task.Run(async () => await ValidateOtherSessionTask(_tokenControlSessionSource.Token, waitTime, source), _tokenControlSessionSource.Token);
            }

            // Listen Login
            if (source == EnumResources.AgilityStudio)
            {
                // Only AgilityStudio answers other instances' requests for the signed-in user.
                StartListeningLoginPipe();
            }

            // An empty language makes SaveCredentials use the current LanguageManager language;
            // the reread refreshes the properties and applies the language preference.
            await SaveCredentials(username, password, remember, autoLogin, string.Empty);
            ReadCredentials();

            return LoginResult.Success;
        }

        /// <summary>
        /// Posts a hand-built JSON body with the credentials, machine name and domain name, and
        /// stores the parsed answer as the signed-in user.
        /// </summary>
        private LoginResult Login(string username, string password, string source)
        {
            // An empty address is first resolved by the connection itself.
            if (string.IsNullOrWhiteSpace(ConnectionAddress))
            {
                AgilityConnection.SetServerAddress();
            }

            var relativePath = ConnectionAddress + ConstantsUtility.Authentication;
            // Each value is JSON-escaped, so quotes or backslashes in the password cannot break
            // the body.
            var body = $@"{{""username"":""{EscapeJsonValue(username)}"",""password"":""{EscapeJsonValue(password)}"",""source"":""{EscapeJsonValue(source)}"",""device"":""{EscapeJsonValue(Environment.MachineName)}"",""company"":""{EscapeJsonValue(Environment.UserDomainName)}""}}";

            var result = AgilityConnection.GetUrlContent(ConnectionAddress, relativePath, body);

            // An empty reply or the not-found marker means the server could not be reached;
            // nothing is stored.
            if (string.IsNullOrWhiteSpace(result) || result == EnumResources.AgilityConnectionNotFound)
            {
                return LoginResult.CannotConnect;
            }

            // Fix Password Backslash
            string badPasswordToken = @"\\""";
            // Each backslash-backslash-quote sequence in the reply becomes backslash-quote before
            // parsing.
            string goodPasswordToken = "\\\"";
            if (result.Contains(badPasswordToken))
            {
                result = result.Replace(badPasswordToken, goodPasswordToken);
            }

            // Taken before the stored user is replaced, so local preferences carry over.
            var userPreferences = AgilityConnection.AgilityDataManagement.AgilityConfiguration.UserSettings.Preferences;

            AuthUtility.UserAuthenticated = JsonConvert.DeserializeObject<User>(result);
            AuthUtility.UserAuthenticated.Preferences = userPreferences;
            // The password typed in is kept on the user, not any value from the reply.
            AuthUtility.UserAuthenticated.Password = password;

            AgilityConnection.AgilityDataManagement.AgilityConfiguration.UserSettings = AuthUtility.UserAuthenticated;
            AgilityConnection.AgilityDataManagement.SaveToConfigurationFile();

            Log.LogEvent(EnumResources.Access, "login", AuthUtility.UserAuthenticated.Username + "LoginAuthCompleted", Log.LogSeverity.Warning);

            StatusLogin?.Invoke("login");

            return LoginResult.Success;
        }

        /// <summary>
        /// JsonConvert.ToString gives a quoted JSON literal and the outer quotes are cut off: for
        /// example a"b becomes "a\"b", which returns a\"b. Null is sent as an empty value.
        /// </summary>
        private static string EscapeJsonValue(string value)
        {
            var quoted = JsonConvert.ToString(value ?? string.Empty);
            return quoted.Substring(1, quoted.Length - 2);
        }

        /// <summary>
        /// Asks the menu process over its pipe for a connection and, if it answers, sets UserName
        /// and Password from the reply; any failure is logged and returns false.
        /// </summary>
        public bool GetConnectionFromMenuAgility()
        {
            try
            {
                var pipeClient = SingletonHelper<PipeClient>.Instance;
                pipeClient.Args.Clear();
                pipeClient.Args.Add(AgilityFramework.Utility.ConstantsUtility.PipeKey, AgilityFramework.Utility.ConstantsUtility.Connection);
                pipeClient.Args.Add(AgilityFramework.Utility.ConstantsUtility.ResponseTypeKey, AgilityFramework.Utility.ConstantsUtility.Raw);

                // A false return from Send is treated as the menu process not running.
                if (!pipeClient.Send(PipeServerName.ServerMenuAgility, 1000))
                {
                    throw new Exception("LoginAgilityNotStarted");
                }

                var response = pipeClient.GetResponseServer().Replace("\r\n", string.Empty);

                if (string.IsNullOrWhiteSpace(response) || response.Equals("null"))
                {
                    throw new Exception("LoginCannotGetCredentials");
                }

                // The decrypted text holds the name and password joined by CredentialSeparator.
                // Empty pieces are dropped, so fewer than two pieces throws on indexing, which
                // ends in the catch returning false.
                string[] credentials = ServiceEncryption.InternalEncryption.Decrypt(response)
                    .Split(new[] { EnumResources.CredentialSeparator }, StringSplitOptions.RemoveEmptyEntries);

                UserName = credentials[0];
                Password = credentials[1];

                return true;
            }
            catch (Exception e)
            {
                Log.LogEvent(EnumResources.Access, "login", e, Log.LogSeverity.Error);
            }

            return false;
        }

        /// <summary>
        /// Precedence is the stored configuration, then the authenticated user, then the Language
        /// property read from the remember file, and English when all are blank.
        /// </summary>
        public void SetLanguagePreference()
        {
            var language = AgilityLanguage.Language.En.ToString();

            if (!string.IsNullOrWhiteSpace(AgilityConnection?.AgilityDataManagement.AgilityConfiguration.UserSettings?.Preferences?.Language))
            {
                language = AgilityConnection?.AgilityDataManagement.AgilityConfiguration.UserSettings?.Preferences.Language;
            }
            else if (!string.IsNullOrWhiteSpace(AuthUtility.UserAuthenticated?.Preferences?.Language))
            {
                language = AuthUtility.UserAuthenticated?.Preferences?.Language;
            }
            else if (!string.IsNullOrWhiteSpace(Language))
            {
                language = Language;
            }

            LanguageManager.SetLanguage(language);
        }

        /// <summary>
        /// Saves the whole configuration; the preferences are serialized here only for the log
        /// entry.
        /// </summary>
        public void SavePreferences()
        {
            try
            {
                var pref = JsonConvert.SerializeObject(AuthUtility.UserAuthenticated?.Preferences);

                Log.LogEvent(EnumResources.Access, "LoginStoredPreferences", "LoginStoredPreferencesMessage" + pref, Log.LogSeverity.Warning);

                AgilityConnection.AgilityDataManagement.SaveToConfigurationFile();
            }
            catch (Exception e)
            {
                Log.LogEvent(EnumResources.Access, "LoginStoredPreferences", e, Log.LogSeverity.Error);
            }
        }

        /// <summary>
        /// Writes five lines in order (encrypted name, encrypted password, remember flag,
        /// auto-login flag, language), which ReadCredentials reads back by position.
        /// </summary>
        private async Task SaveCredentials(string username, string password, bool remember, bool autoLogin, string language)
        {
            //get the language for remember user and password checked
            if (string.IsNullOrWhiteSpace(language))
            {
                language = LanguageManager.Language.ToString();
            }

            // The folder and file are created on first use.
            if (!Directory.Exists(Path.GetDirectoryName(AuthUtility.AgilityRememberPath)))
                Directory.CreateDirectory(Path.GetDirectoryName(AuthUtility.AgilityRememberPath));

            if (!File.Exists(AuthUtility.AgilityRememberPath))
                File.Create(AuthUtility.AgilityRememberPath).Dispose();
            else
            {
                // Remove the Hidden attribute on the file.
                FileInfo file = new FileInfo(AuthUtility.AgilityRememberPath);
                // On Windows, opening a hidden file for overwrite fails, so the attribute is
                // cleared first and set again after writing.
                file.Attributes &= ~FileAttributes.Hidden;
            }

            using (var writer = new StreamWriter(AuthUtility.AgilityRememberPath))
            {
                //Write all credentials; the password only when remembered
                username = ServiceEncryption.InternalEncryption.Encrypt(username);
                // Without remember or auto login, an encrypted empty string replaces the password.
                password = ServiceEncryption.InternalEncryption.Encrypt(remember || autoLogin ? password : string.Empty);

                await writer.WriteLineAsync(username);
                await writer.WriteLineAsync(password);
                await writer.WriteLineAsync(remember ? "true" : "false");
                await writer.WriteLineAsync(autoLogin ? "true" : "false");
                await writer.WriteLineAsync(language);

                writer.Close();
            }

            // Hide File to extra user
            File.SetAttributes(AuthUtility.AgilityRememberPath, File.GetAttributes(AuthUtility.AgilityRememberPath) | FileAttributes.Hidden);
        }

        /// <summary>
        /// Returns false when this is the only process with this name. Otherwise it loads the other
        /// instance's user, from its login pipe or from the credentials config file, restarts the
        /// session check and returns true.
        /// </summary>
        public bool ValidateAnotherAgilityStudioRunning(string source, int waitTime)
        {
            try
            {
                // Under the Visual Studio hosting process the name ends in .vshost; stripping it
                // lets both instances match.
                var agilityStudioProcesses = Process.GetProcessesByName(AppDomain.CurrentDomain.FriendlyName.Replace(".vshost", string.Empty));

                if (agilityStudioProcesses.Length <= 1)
                    return false;

                // 2.1 Request logout of the other instance
                var pipeClient = SingletonHelper<PipeClient>.Instance;

                pipeClient.Args.Clear();
                pipeClient.Args.Add(AgilityFramework.Utility.ConstantsUtility.PipeKey, AgilityFramework.Utility.ConstantsUtility.RequestLogout);

                // When the other instance does not answer, the credentials config file it wrote at
                // login is the fallback, and failing that too returns false.
                if (!pipeClient.Send(PipeServerName.ServerAgilityStudioLogin, 1000))
                {
                    if (!ReadCredentialsConfigFile())
                        return false;
                }
                else
                {
                    try
                    {
                        var response = pipeClient.GetResponseServer();
                        // The reply is the User that ProcessPipeAction in the other instance
                        // encrypted with ConnectionEncryption.
                        var serializedUserCredentials = ServiceEncryption.ConnectionEncryption.Decrypt(response.Replace("\r\n", string.Empty));

                        // 2.2 Read credentials
                        AuthUtility.UserAuthenticated = JsonConvert.DeserializeObject<User>(serializedUserCredentials);
                        AgilityConnection.AgilityDataManagement.AgilityConfiguration.UserSettings = AuthUtility.UserAuthenticated;
                    }
                    catch (Exception e)
                    {
                        Log.LogEvent(EnumResources.Access, "LoginLogoutOtherInstance", e, Log.LogSeverity.Error);
                        // The result is not checked here, so the method goes on to start the check
                        // even if the file read fails.
                        ReadCredentialsConfigFile();
                    }
                }

                // The clock is reset so the new check does not start already past an alert
                // threshold.
                LastSessionActiveTime = DateTime.Now;

                if (_tokenControlSessionSource != null)
                {
                    if (!_tokenControlSessionSource.IsCancellationRequested)
                        _tokenControlSessionSource.Cancel();
                    _tokenControlSessionSource.Dispose();
                }

                _tokenControlSessionSource = new CancellationTokenSource();

                _taskControlSession = Task.Run(async () => await ValidateOtherSessionTask(_tokenControlSessionSource.Token, waitTime, source), _tokenControlSessionSource.Token);

                return true;
            }
            catch (Exception e)
            {
                Log.LogEvent(EnumResources.Access, "LoginValidateOtherProcess", e, Log.LogSeverity.Error);

                return false;
            }
        }

        /// <summary>
        /// Errors are logged and swallowed, so a failed pipe start does not fail the login.
        /// </summary>
        private void StartListeningLoginPipe()
        {
            try
            {
                // 1. Create Task Server Pipe
                _pipeServer = new PipeServer(PipeServerName.ServerAgilityStudioLogin);

                _pipeServer.PipeAction += ProcessPipeAction;

                _pipeServer.Listen();

                // The returned task is discarded; the message server runs on its own.
                _ = _pipeServerInit.StarPipeServer(this, PipeServerName.ServerAgilityStudioLogin + ".MessageServer");

                // Writes the user to the credentials config file for the case where the pipe does
                // not answer.
                SaveCredentialsConfigFile();
            }
            catch (Exception e)
            {
                Log.LogEvent(EnumResources.Access, "login", e, Log.LogSeverity.Error);
            }
        }

        /// <summary>
        /// Polls token verification every waitTime milliseconds. A successful check refreshes the
        /// token and the active time. A server rejection logs out with the server's code and
        /// message. A missing or unreadable answer escalates through OnSessionChange levels 1 to 3,
        /// then logs out.
        /// </summary>
        private async Task ValidateOtherSessionTask(CancellationToken token, int waitTime, string source)
        {
            var url = $@"{ConnectionAddress}{ConstantsUtility.TokenVerification}{source}{AgilityFramework.Utility.ConstantsUtility.Permission}";
            var alert_soft_stop = false;
            var alert_hard_stop = false;

            // The token is checked only here, so a cancel takes effect after the current request
            // and delay finish.
            while (!token.IsCancellationRequested)
            {
                // 60_000 is passed as the request timeout, so one pass can take up to a minute
                // plus waitTime.
                var response = AgilityConnection.GetContent(url, string.Empty, Constants.EmptyStringEncoding, string.Empty, GetTokenHeader(), 60_000);

                if (!string.IsNullOrWhiteSpace(response) && response != EnumResources.AgilityConnectionNotFound)
                {
                    try
                    {
                        // With CheckAdditionalContent off, text after the JSON object does not
                        // cause an error.
                        var tokenValidation = JsonConvert.DeserializeObject<TokenValidation>(response, new JsonSerializerSettings()
                        {
                            CheckAdditionalContent = false
                        });

                        // This is a clear rejection by the server, such as another session or
                        // expired rights, and logs out at once without the grace period.
                        if (!tokenValidation.Success)
                        {
                            string message = $"---\n\nCode: {tokenValidation.Code}.\n{tokenValidation.Error}";
                            if (!string.IsNullOrWhiteSpace(tokenValidation.date))
                                message += $"\n\nDate: {tokenValidation.date}";

                            await Logout(message);
                            return;
                        }

                        // Update new token
                        AuthUtility.UserAuthenticated.Token = tokenValidation.token;
                        // The refreshed token goes to both copies and is saved, so the next
                        // request and a restart use it.
                        AgilityConnection.AgilityDataManagement.AgilityConfiguration.UserSettings.Token = tokenValidation.token;
                        AgilityConnection.AgilityDataManagement.SaveToConfigurationFile();

                        // Update LastSessionActiveTime
                        LastSessionActiveTime = DateTime.Now;

                        // This skips the failure escalation below.
                        await Task.Delay(waitTime);
                        continue;
                    }
                    catch (Exception e)
                    {
                        Log.LogEvent(EnumResources.Access, "LoginVerifyOtherUserorPassword", e, Log.LogSeverity.Error);
                    }
                }

                // Example with the last success at 10:00: a failure at 10:01:30 raises level 1
                // once, one at 10:03:10 raises level 2 once, and one at 10:05:20 raises level 3
                // and logs out. At exactly five minutes none fires and the loop waits.
                var now = DateTime.Now;

                if (now.Subtract(LastSessionActiveTime) > TimeSpan.FromMinutes(1))
                {
                    now = DateTime.Now;

                    // Each alert flag is set once, so later failures in the same window fall
                    // through to the later checks.
                    if (now.Subtract(LastSessionActiveTime) < TimeSpan.FromMinutes(3) && !alert_soft_stop)
                    {
                        OnSessionChange?.Invoke(this, new Tuple<int, string>(1, LanguageManager.GetString("Need_AlertHelpIsDown")));
                        alert_soft_stop = true;
                        await Task.Delay(waitTime);
                        continue;
                    }
                }

                now = DateTime.Now;

                if (now.Subtract(LastSessionActiveTime) >= TimeSpan.FromMinutes(3))
                {
                    now = DateTime.Now;

                    // At three minutes or more, level 1 is skipped even if it never fired.
                    if (now.Subtract(LastSessionActiveTime) < TimeSpan.FromMinutes(5) && !alert_hard_stop)
                    {
                        OnSessionChange?.Invoke(this, new Tuple<int, string>(2, LanguageManager.GetString("Need_AlertHelpTimeToClose")));
                        alert_hard_stop = true;
                        await Task.Delay(waitTime);
                        continue;
                    }
                }

                now = DateTime.Now;

                // Past five minutes this logs out through the private overload, which does not
                // raise StatusLogin.
                if (now.Subtract(LastSessionActiveTime) > TimeSpan.FromMinutes(5))
                {
                    OnSessionChange?.Invoke(this, new Tuple<int, string>(3, LanguageManager.GetString("AlertHelpLostConnection")));
                    await Logout("By Debug");
                    break;
                }

                // Await time delay
                await Task.Delay(waitTime);
            }
        }

        /// <summary>
        /// Stops the session check and waits up to twenty seconds for it, then releases it, ends
        /// the session on the server and locally, and raises StatusLogin with the logout status.
        /// </summary>
        public async Task Logout()
        {
            try
            {
                try
                {
                    //Stop ValidateOtherSession
                    if (_taskControlSession != null && !_taskControlSession.IsCompleted)
                    {
                        _tokenControlSessionSource?.Cancel();

                        // The loop sees the cancel only between passes, so the wait is capped;
                        // after the cap the method goes on anyway.
                        await Task.WhenAny(_taskControlSession, Task.Delay(TimeSpan.FromSeconds(20)));

                        if (!_taskControlSession.IsCompleted)
                        {
                            Log.LogEvent(EnumResources.Logout, "Cancel not completed", string.Empty, Log.LogSeverity.Warning);
                        }
                    }
                }
                catch (Exception e)
                {
                    Log.LogEvent(EnumResources.Logout, "AuthControlRoomLogout", e, Log.LogSeverity.Error);
                }
            }
            finally
            {
                // A session check that did not stop in time still runs: a task can be disposed only once it has ended.
                if (_taskControlSession?.IsCompleted == true)
                    _taskControlSession.Dispose();
                // The fields are nulled so Login and ValidateAnotherAgilityStudioRunning see no
                // check to cancel.
                _tokenControlSessionSource?.Dispose();
                _taskControlSession = null;
                _tokenControlSessionSource = null;

                // Always runs, even when stopping the check threw.
                await Logout(string.Empty);

                // The constructor's handler reads any status other than "login" as logged out for
                // the status pipe.
                StatusLogin?.Invoke(EnumResources.Logout);
            }
        }

        /// <summary>
        /// Rewrites the remember file from the current properties, so the password stays stored
        /// only if Remember or AutoLogin is set. It then ends the session on the server, clears the
        /// local user and configuration, and raises OnLogout with the reason.
        /// </summary>
        private async Task Logout(string reason)
        {
            await SaveCredentials(UserName, Password, Remember, AutoLogin, string.Empty);

            // The server logout goes out while the token is still set.
            var response = AgilityConnection.GetContent(ConnectionAddress + ConstantsUtility.Logout, string.Empty, Constants.EmptyStringEncoding, string.Empty, GetTokenHeader(), 60_000);

            // AutoLogin is passed to both logout calls, which decide how much of each user they
            // clear.
            AuthUtility.UserAuthenticated.logout(AutoLogin);
            AgilityConnection.AgilityDataManagement.AgilityConfiguration.UserSettings.logout(AutoLogin);
            AgilityConnection.AgilityDataManagement.SaveToConfigurationFile();

            // Raised after the configuration is saved.
            OnLogout?.Invoke(this, reason);

            Log.LogEvent(EnumResources.Logout, EnumResources.Access, response, Log.LogSeverity.Warning);
        }

        /// <summary>
        /// Reads the remember file by line position and always applies the language preference
        /// afterward, even when the file is missing or the read fails.
        /// </summary>
        public void ReadCredentials()
        {
            if (!File.Exists(AuthUtility.AgilityRememberPath))
            {
                SetLanguagePreference();
                return;
            }

            try
            {
                var credentials = File.ReadAllLines(AuthUtility.AgilityRememberPath);

                // A short file makes First throw; properties set before the failing line keep
                // their new values, and the rest keep their old ones.
                var encryptedUserName = credentials.Skip(0).Take(1).First();
                var encryptedPassword = credentials.Skip(1).Take(1).First();
                Remember = Convert.ToBoolean(credentials.Skip(2).Take(1).First());
                AutoLogin = Convert.ToBoolean(credentials.Skip(3).Take(1).First());
                UserName = ServiceEncryption.InternalEncryption.Decrypt(encryptedUserName);
                Password = ServiceEncryption.InternalEncryption.Decrypt(encryptedPassword);
                Language = credentials.Skip(4).Take(1).First();
            }
            catch (Exception e)
            {
                Log.LogEvent(EnumResources.Access, "LoginReadCredentials", e, Log.LogSeverity.Error);
            }

            SetLanguagePreference();
        }

        /// <summary>
        /// Errors are logged and swallowed; a failed write only loses the fallback for a second
        /// instance.
        /// </summary>
        private void SaveCredentialsConfigFile()
        {
            try
            {
                if (!Directory.Exists(Path.GetDirectoryName(CredentialsConfigFilePath)))
                {
                    Directory.CreateDirectory(Path.GetDirectoryName(CredentialsConfigFilePath));
                }

                File.WriteAllText(CredentialsConfigFilePath, ServiceEncryption.InternalEncryption.Encrypt(JsonConvert.SerializeObject(AuthUtility.UserAuthenticated)));
            }
            catch (Exception e)
            {
                Log.LogEvent(EnumResources.Access, "login", e, Log.LogSeverity.Error);
            }
        }

        /// <summary>
        /// Returns true only when the file exists and decrypts and parses; a missing file is logged
        /// like any other error.
        /// </summary>
        private bool ReadCredentialsConfigFile()
        {
            try
            {
                if (!File.Exists(CredentialsConfigFilePath))
                    throw new Exception("ConfigurationFileNotFound");

                var result = File.ReadAllText(CredentialsConfigFilePath, Encoding.UTF8);
                AuthUtility.UserAuthenticated = JsonConvert.DeserializeObject<User>(ServiceEncryption.InternalEncryption.Decrypt(result));

                return true;
            }
            catch (Exception e)
            {
                Log.LogEvent(EnumResources.Access, "LoadConfig", e, Log.LogSeverity.Error);
            }

            return false;
        }

        /// <summary>
        /// With no signed-in user, the header value is "Bearer " with nothing after it.
        /// </summary>
        public static Dictionary<string, string> GetTokenHeader() => new Dictionary<string, string>
        {
            { "Authorization", @"Bearer " + AuthUtility.UserAuthenticated?.Token }
        };

        /// <summary>
        /// ObjectDisposedException is ignored because Login may dispose the source between the
        /// check and Cancel.
        /// </summary>
        internal void CancelLoginAttempt()
        {
            if (_tokenSource != null && !_tokenSource.IsCancellationRequested)
            {
                try
                {
                    _tokenSource.Cancel();
                }
                catch (ObjectDisposedException)
                { }
            }            
        }

        /// <summary>
        /// Runs on the login pipe server for each incoming request and answers only logout
        /// requests.
        /// </summary>
        private void ProcessPipeAction(Dictionary<string, string> args)
        {
            // Requests without the key, or with any other value, get no reply; the match ignores
            // case.
            if (!args.ContainsKey(ConstantsUtility.PipeKey) || !args[ConstantsUtility.PipeKey].Equals(ConstantsUtility.RequestLogout, StringComparison.CurrentCultureIgnoreCase))
            {
                return;
            }

            // This uses ConnectionEncryption, the same scheme ValidateAnotherAgilityStudioRunning
            // decrypts with, not the InternalEncryption used for files.
            var encryptedSerialize = ServiceEncryption.ConnectionEncryption.Encrypt(JsonConvert.SerializeObject(AuthUtility.UserAuthenticated));
            Log.LogEvent(EnumResources.Access, "LoginOtherAgilityRequest", string.Empty, Log.LogSeverity.Success, string.Empty);

            _pipeServer.Response(encryptedSerialize);
        }
    }
}
