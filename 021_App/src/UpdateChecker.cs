/*
 * Decides whether an update is needed. It reads the installed installer's file version, asks the
 * server for the latest version in the same major.minor line and compares the first three parts.
 * An up-to-date result ends the process. Otherwise the offered version is shown in the window and
 * UpdateInstaller prepares and starts the download. All errors are logged and leave the method
 * without updating.
 */
using AgilityFramework;
using AgilityFramework.Utility;
using AgilityLog;
using App;
using System;
using System.Diagnostics;
using System.Linq;
using File = System.IO.File;

public sealed class UpdateChecker
{
    UpdateInstaller _updateInstaller;

    MainWindow _updateWindow;

    readonly string _installPath = ConstantsUtility.BaseDirectoryLocation + @"AgilityLog\";

    readonly Log _log = new Log(Log.AgilityApplication.StandaloneUpdater, false, ConstantsUtility.BaseDirectoryLocation, "Updater");

    AgilityConnection _requestServer = new AgilityConnection(AgilityConnection.GetProxyConfiguration(), AgilityConnection.GetConnectionAddresses());

    public UpdateChecker(MainWindow updateWindow)
    {
        _updateWindow = updateWindow;
        _updateInstaller = new UpdateInstaller(updateWindow);
    }

    public void CheckForUpdate()
    {
        try
        {
            if (!File.Exists(_installPath + "AgilityClassInstaller.exe")) //Just to ensure something very wrong doesn't happen!!!
            {
                return;
            }

            string[] version = FileVersionInfo.GetVersionInfo(_installPath + "AgilityClassInstaller.exe").FileVersion.Split('.');

            //Does a new version Exists on server?
            var lastVersion = _requestServer.GetContent(string.Format("{0}/app/AgilityClassInstaller/check.aspx?ver={1}", _requestServer.ConnectionAddress, (version[0] + @"." + version[1])), string.Empty, "GET", "application/x-www-form-urlencoded", null, 60000).Trim();

            //Is the installed version already up to date?
            if (IsInstalledVersionUpToDate(lastVersion, version))
            {
                // ExitApplication ends the process, so the lines below run only when an update is
                // available.
                _updateWindow.ExitApplication();
            }

            // Only the first line of the response is taken as the version to offer.
            string updateVersion = lastVersion.Split('\r', '\n').ToList()[0];

            _updateWindow.versionLabel.Content = _updateWindow.versionLabel.Content?.ToString() + " " + updateVersion;

            _updateInstaller.PrepareAndDownload(version, updateVersion);
        }
        catch (Exception ex)
        {
            _log.LogMyEvent("Updater", nameof(CheckForUpdate), ex);
        }
    }

    private bool IsInstalledVersionUpToDate(string lastVersion, string[] version)
    {
        try
        {
            if (lastVersion == "0") //Server response error!
            {
                return true;
            }

            string[] lastVersionNumber = lastVersion.Split('.');

            for (int i = 0; i < 3; i++)
            {
                if (Convert.ToInt32(lastVersionNumber[i]) > Convert.ToInt32(version[i]))
                {
                    return false;
                }
            }

            return true;
        }
        catch (Exception)
        {
            return true;
        }
    }
}
