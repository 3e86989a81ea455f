/*
 * Carries out the file side of an update. PrepareAndDownload clears the previous download,
 * extracted folder and backup, asks the user to confirm and starts the download on a thread-pool
 * task. That task waits on MainWindow's _downloadFinished event, which the window's completion
 * handlers set. ApplyDownloadedFiles then mirrors every extracted file into the install folder,
 * first copying each file it would overwrite into the backup folder. RestoreFromBackup copies
 * those files back when the update fails or is abandoned. Failures while applying or restoring end
 * in an installer restart through AppUpdater and ExitApplication.
 */
using AgilityFramework;
using AgilityFramework.Utility;
using AgilityLanguage;
using AgilityLog;
using App;
using System;
using System.IO;
using System.Net;
using System.Threading;
using System.Threading.Tasks;
using System.Windows;
using MessageBox = AgilityUiTheme.Windows.MessageBox;

public sealed partial class UpdateInstaller
{
    MainWindow _mainWindow;

    readonly Log _log = new Log(Log.AgilityApplication.StandaloneUpdater, false, ConstantsUtility.BaseDirectoryLocation, "Updater");
    readonly string _downloadFile = ConstantsUtility.BaseDirectoryLocation + @"AgilityUpdater.zip";
    readonly string _extractPath = ConstantsUtility.BaseDirectoryLocation + @"AgilityUpdater\";
    /// <summary>
    /// Holds only the originals replaced in the current run, because PrepareAndDownload deletes it
    /// before each download.
    /// </summary>
    readonly string _backupPath = ConstantsUtility.BaseDirectoryLocation + @"AgilityBackup\";
    /// <summary>
    /// The installation folder that files are copied into and restored to.
    /// </summary>
    readonly string _installPath = ConstantsUtility.BaseDirectoryLocation + @"AgilityLog\";

    AgilityConnection _requestServer = new AgilityConnection(AgilityConnection.GetProxyConfiguration(), AgilityConnection.GetConnectionAddresses());
    readonly AppUpdater _appUpdater = new AppUpdater();
    /// <summary>
    /// Reads the event from the window on each access, so both classes use the same instance.
    /// </summary>
    AutoResetEvent _downloadFinished => _mainWindow._downloadFinished;

    public UpdateInstaller(MainWindow mainWindow)
    {
        _mainWindow = mainWindow;
    }

    public void PrepareAndDownload(string[] version, string updateVersion)
    {
        try
        {
            if (File.Exists(_downloadFile))
            {
                File.Delete(_downloadFile);
            }

            if (Directory.Exists(_extractPath))
            {
                Directory.Delete(_extractPath, true);
            }

            // Recreated empty so the zip can be extracted without clashing with files left from an
            // earlier run.
            Directory.CreateDirectory(_extractPath);

            if (Directory.Exists(_backupPath))
            {
                Directory.Delete(_backupPath, true);
            }

            string downloadUrl = _requestServer.ConnectionAddress + string.Format("/app/AgilityClassInstaller/download.aspx?ver={0}", version[0] + "." + version[1]);

            if (MessageBox.Show(LanguageManager.GetString(StringRes.Message_Update_Files_Download_Start_Ask) + " " + updateVersion + "?", "Agility Updater", MessageBoxButton.OKCancel, MessageBoxImage.Asterisk) == MessageBoxResult.Cancel)
            {
                // Cancel ends the process here, so no download starts.
                _mainWindow.ExitApplication();
            }

            _mainWindow.Visibility = Visibility.Visible;
            Thread.Sleep(2000);

            // The download runs on the thread pool, so the constructor that led here can return
            // while this task waits up to 30 minutes.
            Task.Run(() => DownloaderAsync(_downloadFile, downloadUrl, AgilityConnection.GetProxyConfiguration()));
        }
        catch (Exception exception)
        {
            _log.LogMyEvent("Updater", nameof(PrepareAndDownload), exception);
        }
    }

    public void ApplyDownloadedFiles()
    {
        try
        {
            string[] files = Directory.GetFiles(_extractPath, "*", SearchOption.AllDirectories);
            // Backups are taken only when AgilityUpdater.exe is present in the install folder.
            // Without it, files are copied in without saving what they replace.
            bool installationExists = File.Exists(_installPath + "AgilityUpdater.exe");

            foreach (string file in files)
            {
                ApplyFile(file, installationExists);
            }
        }
        catch (Exception exception)
        {
            _log.LogMyEvent("Updater", nameof(ApplyDownloadedFiles), exception);
            _log.LogError("Updater", nameof(ApplyDownloadedFiles), "The update could not be completed!");
            // Because this catch exits the process, a copy failure never reaches the catch in
            // OnDownloadCompleted.
            RestoreFromBackup();
            _appUpdater.RunUpdate(_mainWindow);
            _mainWindow.ExitApplication();
        }
    }

    public void DeleteInstallArtifacts()
    {
        try
        {
            File.Delete(_downloadFile);
            // A missing folder makes this throw; that error and any other delete error are
            // swallowed, and a missing zip does not throw at all.
            Directory.Delete(_extractPath, true);
        }
        catch
        {
        }
    }

    /// <summary>
    /// Downloads the latest update from the server
    /// </summary>
    private async Task DownloaderAsync(string destinationPath, string sourceUrl, WebProxy proxy)
    {
        // These ServicePointManager settings apply to the whole process, enabling TLS 1.0, 1.1 and
        // 1.2 for later connections as well.
        ServicePointManager.Expect100Continue = true;
        ServicePointManager.DefaultConnectionLimit = 9999;
        ServicePointManager.SecurityProtocol = SecurityProtocolType.Tls
               | SecurityProtocolType.Tls11
               | SecurityProtocolType.Tls12;

        WebClient client = new WebClient { Proxy = proxy };

        try
        {
            client.DownloadProgressChanged += _mainWindow.OnDownloadProgressChanged;
            client.DownloadFileCompleted += _mainWindow.OnDownloadCompleted;

            client.DownloadFileAsync(new Uri(sourceUrl), destinationPath);

            // MainWindow's CancelDownload or OnDownloadCompleted sets the event. If 30 minutes
            // pass without it, the download is abandoned, its partial file is deleted and the
            // process ends.
            if (!_downloadFinished.WaitOne(new TimeSpan(0, 30, 0), false))
            {
                MessageBox.Show(LanguageManager.GetString(StringRes.Message_Update_Connection_Problem), "Agility Updater", MessageBoxButton.OK, MessageBoxImage.Hand);

                _log.LogError("Downloader", "Update problem", "Process lasted to long! Destination path: " + destinationPath);

                //Cancel and dispose client!
                client.CancelAsync();
                client.Dispose();
                if (File.Exists(destinationPath))
                {
                    File.Delete(destinationPath);
                }

                _mainWindow.ExitApplication();
            }
        }
        catch (Exception exception)
        {
            _log.LogMyEvent("Updater", "Downloader", exception);
            _mainWindow.ExitApplication();
        }
    }

    /// <summary>
    /// Copies one extracted file into the installation; with an installation present, the file it replaces is kept in the backup first.
    /// </summary>
    private void ApplyFile(string file, bool installationExists)
    {
        // Maps the path by replacing the extract-folder prefix; for example,
        // <base>AgilityUpdater\bin\a.dll becomes <base>AgilityLog\bin\a.dll.
        string destination = file.Replace(_extractPath, _installPath);

        if (installationExists && File.Exists(destination))
        {
            BackupFile(destination);
        }

        // Creates any subfolder the update adds, then copies over an existing file.
        Directory.CreateDirectory(Path.GetDirectoryName(destination));
        File.Copy(file, destination, true);
    }

    private void BackupFile(string filePath)
    {
        if (!Directory.Exists(_backupPath))
        {
            Directory.CreateDirectory(_backupPath);
        }

        // Mirrors the folder under the backup root; for example, <base>AgilityLog\bin becomes
        // <base>AgilityBackup\bin. A path with no directory part is not backed up.
        string backupDirectory = Path.GetDirectoryName(filePath)?.Replace(_installPath, _backupPath);

        if (string.IsNullOrWhiteSpace(backupDirectory))
        {
            return;
        }

        if (!Directory.Exists(backupDirectory))
        {
            Directory.CreateDirectory(backupDirectory);
        }

        string backupFile = filePath.Replace(_installPath, _backupPath);
        File.Copy(filePath, backupFile, true);
    }

    public void RestoreFromBackup()
    {
        try
        {
            _log.LogInfo("Updater", nameof(RestoreFromBackup), "Restoring files from backup");

            // Only backed-up files are copied back; files the update added stay in place. A
            // missing backup folder makes GetFiles throw, so the catch below runs.
            foreach (string file in Directory.GetFiles(_backupPath, "*", SearchOption.AllDirectories))
            {
                string destination = file.Replace(_backupPath, _installPath);
                File.Copy(file, destination, true);
            }

            // After the restore the backup folder is removed, so a later RestoreFromBackup finds
            // no folder and takes the catch path.
            Directory.Delete(_backupPath, true);
        }
        catch (Exception exception)
        {
            _log.LogMyEvent("Updater", nameof(RestoreFromBackup), exception);
            _log.LogError("Updater", nameof(RestoreFromBackup), "The update could not be completed!");
            _appUpdater.RunUpdate(_mainWindow);
            _mainWindow.ExitApplication();
        }
    }
}
