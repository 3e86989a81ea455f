/*
 * Drives one standalone update run from the window's constructor. It picks the UI language and
 * blocks until the server is reachable. It then hands off to UpdateChecker, which either ends the
 * process or starts a background download through UpdateInstaller. The download's WebClient
 * reports progress and completion to this window's handlers, which move the progress bar, unpack
 * the zip, stop running processes through AppUpdater, copy the files in and restart the installer.
 * _downloadFinished is the shared signal: the handlers set it so the download wait in
 * UpdateInstaller ends.
 */
using AgilityFramework;
using AgilityFramework.Utility;
using AgilityLanguage;
using AgilityLog;
using AgilityUiTheme.Windows;
using System;
using System.ComponentModel;
using System.IO.Compression;
using System.Net;
using System.Reflection;
using System.Threading;
using MessageBox = AgilityUiTheme.Windows.MessageBox;

namespace App
{
    /// <summary>
    /// Interaction logic for MainWindow.xaml
    /// </summary>
    public sealed partial class MainWindow
    {
        /// <summary>
        /// Everything up to starting the download runs inside this constructor on the UI thread. An
        /// up-to-date install or a cancelled prompt ends the process before the constructor
        /// returns.
        /// </summary>
        public MainWindow()
        {
            _updateInstaller = new UpdateInstaller(this);
            UpdateChecker updateChecker = new UpdateChecker(this);
            _appUpdater = new AppUpdater();

            LanguageManager.LoadLanguageFiles(AgilityMode.AgilityUpdater);

            //Call the language manager
            SetLanguage();

            // SetLanguage runs before InitializeComponent, so the chosen language is already
            // active when the window's controls are created.
            InitializeComponent();

            _updateLog.LogStart();

            //The awaits for internet connection
            while (_requestServer.Offline)
            {
                // Polls every 30 seconds and re-selects a server address each time. While the
                // server stays offline, the constructor blocks indefinitely.
                Thread.Sleep(30000);
                _requestServer.SetServerAddress();
            }

            //Ok, we are online, now check the updates
            updateChecker.CheckForUpdate();

            _updateLog.LogInfo("Updater", "CheckUpdates", $"New version available!");

        }

        /// <summary>
        /// Used only for the Offline check and the address refresh; UpdateChecker and
        /// UpdateInstaller each build their own connection.
        /// </summary>
        AgilityConnection _requestServer = new AgilityConnection(AgilityConnection.GetProxyConfiguration(), AgilityConnection.GetConnectionAddresses());
        /// <summary>
        /// Both paths must match the ones in UpdateInstaller, which downloads to the same zip and
        /// recreates the same extract folder empty before the download starts.
        /// </summary>
        readonly string _downloadFile = ConstantsUtility.BaseDirectoryLocation + @"AgilityUpdater.zip";
        readonly string _extractPath = ConstantsUtility.BaseDirectoryLocation + @"AgilityUpdater\";

        readonly Log _updateLog = new Log(Log.AgilityApplication.StandaloneUpdater, false, ConstantsUtility.BaseDirectoryLocation, "Updater");
        readonly AppUpdater _appUpdater;
        /// <summary>
        /// Shared with UpdateInstaller: its download task waits on this event, and CancelDownload
        /// and OnDownloadCompleted set it. Being an AutoResetEvent, one Set releases the single
        /// waiter and then resets.
        /// </summary>
        internal readonly AutoResetEvent _downloadFinished = new AutoResetEvent(false);
        private readonly UpdateInstaller _updateInstaller;

        private string ShortcutLanguage { get; set; }

        private AgilityConnection AuthenticatedUserConnection { get; set; }

        /// <summary>
        /// Takes the first non-blank language from, in order, the authenticated connection's user
        /// settings, the logged-in user's preferences and ShortcutLanguage, falling back to en-US.
        /// For example, with no user settings and ShortcutLanguage set to fr-FR, the result is
        /// fr-FR.
        /// </summary>
        private void SetLanguage()
        {
            string language = "en-US";

            //We have the connection user settings? Then get it (first option)
            if (!string.IsNullOrWhiteSpace(AuthenticatedUserConnection?.AgilityDataManagement.AgilityConfiguration.UserSettings?.Preferences?.Language))
            {
                language = AuthenticatedUserConnection?.AgilityDataManagement.AgilityConfiguration.UserSettings?.Preferences.Language;
            }
            //We have the already logged in user settings (second option)
            else if (!string.IsNullOrWhiteSpace(AgilityLogin.AuthUtility.UserAuthenticated?.Preferences?.Language))
            {
                language = AgilityLogin.AuthUtility.UserAuthenticated?.Preferences?.Language;
            }
            //We have the .lnk argument language that is going to be the config menu (third option)
            else if (!string.IsNullOrWhiteSpace(ShortcutLanguage))
            {
                language = ShortcutLanguage;
            }

            LanguageManager.SetLanguage(language);
        }

        public void ExitApplication()
        {
            // Blocks the calling thread for five seconds, then ends the process with the current
            // exit code. The method never returns, so nothing placed after a call to it runs.
            Thread.Sleep(5000); //Wait 5 seconds
            Environment.Exit(Environment.ExitCode);
        }

        /// <summary>
        /// Displays the message on the UI thread
        /// </summary>
        public void SetStatusOnUiThread(string message)
        {
            // Invoke is synchronous, so a background caller waits until the label has been
            // updated.
            Dispatcher.Invoke(new Func<object>(() => statusLabel.Content = message));
        }

        #region Downloader

        /// <summary>
        /// Stops the transfer and reports the failure to the log and the user. In every case it
        /// sets _downloadFinished, so the wait in UpdateInstaller ends instead of running to its
        /// 30-minute timeout.
        /// </summary>
        void CancelDownload(WebClient client, Exception exception)
        {
            try
            {
                client.CancelAsync();
                client.Dispose();

                // A null exception means the call came from a negative progress report.
                _updateLog.LogError("Downloader", "Download cancelled", exception?.Message ?? "Invalid download progress");

                MessageBox.Show("The download could not be completed!", "Agility Updater", System.Windows.MessageBoxButton.OK, System.Windows.MessageBoxImage.Hand);
            }
            catch (Exception ex)
            {
                _updateLog.LogError("CancelDownload", "Download cancel failed", ex.Message);
            }
            finally
            {
                _downloadFinished.Set();
            }
        }

        /// <summary>
        /// WebClient may raise this event off the UI thread, so the progress bar is updated through
        /// the Dispatcher.
        /// </summary>
        public void OnDownloadProgressChanged(object sender, DownloadProgressChangedEventArgs e)
        {
            int percent = e.ProgressPercentage;

            if (percent < 0)
            {
                CancelDownload((WebClient)sender, null);
            }

            Dispatcher.BeginInvoke(new Action(() => progressBar.Value = percent));
        }


        public void OnDownloadCompleted(object sender, AsyncCompletedEventArgs e)
        {
            try
            {
                //A cancel is reported by the code that cancelled the download
                if (e.Cancelled || e.Error != null)
                {
                    // A real error that is not a cancel goes through CancelDownload, so it is
                    // logged and shown to the user.
                    if (!e.Cancelled) CancelDownload((WebClient)sender, e.Error);
                    return;
                }

                // ExtractToDirectory throws if a file already exists in the target, so
                // PrepareAndDownload recreates _extractPath empty beforehand.
                ZipFile.ExtractToDirectory(_downloadFile, _extractPath);
                // The order matters: running processes are stopped before files are overwritten,
                // and the installer is restarted only after the copy.
                _appUpdater.ResetAgility();
                _updateInstaller.ApplyDownloadedFiles();
                _appUpdater.RunUpdate(this);

                MessageBox.Show(LanguageManager.GetString(StringRes.Message_Update_Done), "Agility Updater", System.Windows.MessageBoxButton.OK, System.Windows.MessageBoxImage.Asterisk);

                ExitApplication();
            }
            catch (Exception exception)
            {
                // Any failure here restores the files saved in the backup folder, restarts the
                // installer and exits.
                _updateLog.LogError(MethodBase.GetCurrentMethod().Name, string.Empty, exception.Message);
                MessageBox.Show("The update could not be completed!", "Agility Updater", System.Windows.MessageBoxButton.OK, System.Windows.MessageBoxImage.Hand);
                _updateInstaller.RestoreFromBackup();
                _appUpdater.RunUpdate(this);
                ExitApplication();
            }
            finally
            {
                _downloadFinished.Set();
            }
        }
        #endregion //Downloader

        #region Events

        private void Grid_MouseDown(object sender, System.Windows.Input.MouseButtonEventArgs e)
        {
            if (e.ChangedButton == System.Windows.Input.MouseButton.Left)
            {
                // DragMove lets the user move the window by holding the left button on the grid.
                this.DragMove();
            }
        }

        private void Btn_Minimize_Click(object sender, System.Windows.Input.MouseButtonEventArgs e)
        {
            this.WindowState = System.Windows.WindowState.Minimized;
        }

        private void Btn_Close_Click(object sender, System.Windows.Input.MouseButtonEventArgs e)
        {
            // Closing restores any files already replaced, restarts the installer and exits. If no
            // backup folder exists, RestoreFromBackup's own catch restarts the installer and exits
            // first.
            _updateInstaller.RestoreFromBackup();
            _appUpdater.RunUpdate(this);
            ExitApplication();
        }

        private void Btn_Update_Click(object sender, System.Windows.RoutedEventArgs e)
        {
            // Performs the same restore, restart and exit sequence as the close button.
            _updateInstaller.RestoreFromBackup();
            _appUpdater.RunUpdate(this);
            ExitApplication();
        }

        #endregion //Events
    }
}
