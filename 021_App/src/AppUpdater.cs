/*
 * Controls the external processes around an update. ResetAgility stops the related processes and
 * asks the menu through the PipeManager client to close its preferences before files are replaced.
 * RunUpdate starts the installer, asks the menu to start its preferences again and removes the
 * downloaded zip and extracted folder. Both share the singleton pipe client and use fixed
 * five-second waits.
 */
using AgilityFramework;
using PipeManager = AgilityFramework.PipeManager;
using AgilityFramework.Utility;
using AgilityLog;
using App;
using System;
using System.Diagnostics;

public sealed class AppUpdater
{
    readonly string _installPath = ConstantsUtility.BaseDirectoryLocation + @"AgilityLog\";
    readonly Log _log = new Log(Log.AgilityApplication.StandaloneUpdater, false, ConstantsUtility.BaseDirectoryLocation, "Updater");

    /// <summary>
    /// Failures are logged and not rethrown, so the rollback paths that call this still go on to
    /// ExitApplication.
    /// </summary>
    public void RunUpdate(MainWindow updateWindow)
    {
        try
        {
            UpdateInstaller updater = new UpdateInstaller(updateWindow);
            System.Diagnostics.Process.Start(_installPath + "AgilityClassInstaller.exe");

            //Pipe client
            PipeManager.PipeClient pipeMenu = SingletonHelper<PipeManager.PipeClient>.Instance;

            // Gives the installer five seconds to start before the menu is messaged.
            System.Threading.Thread.Sleep(5000);

            //Define arguments
            pipeMenu.Args.Clear();
            // The pipe client is a shared singleton, so its arguments are cleared first to drop
            // values left over from an earlier send.
            pipeMenu.Args.Add(PipeManager.PipeArguments.ApplicationNameValue, "AgilityMenu");
            pipeMenu.Args.Add(PipeManager.PipeArguments.ActionValue, "preferencesstart");

            //Pipe
            pipeMenu.Send(PipeManager.PipeServerName.ServerMenuAgility, 5000);

            _log.LogInfo("Preferences", "Client menu response", pipeMenu.GetResponseServer().Trim());

            // Runs only if starting the installer and the pipe exchange both succeeded.
            updater.DeleteInstallArtifacts();
        }
        catch (Exception exception)
        {
            _log.LogMyEvent("Updater", nameof(RunUpdate), exception);
            _log.LogError("Updater", nameof(RunUpdate), "Preferences related issues");
        }
    }

    /// <summary>
    /// There is no catch around the pipe exchange, so a pipe failure propagates to
    /// OnDownloadCompleted, which then rolls back.
    /// </summary>
    public void ResetAgility()
    {
        PipeManager.PipeClient pipeMenu;
        string[] processNames = { "AgilityClient", "AgilityClassInstaller", "AgilityClassManagerService", "AgilityClassManagerServicePrincipal" };

        foreach (string processName in processNames)
        {
            foreach (Process process in Process.GetProcessesByName(processName))
            {
                try
                {
                    _log.LogInfo("Updater", "Preferences", $"The {processName} application is closing!");
                    // Kill failures, such as a process that has already ended, are ignored so the
                    // remaining processes are still stopped.
                    process.Kill();
                }
                catch
                {
                    //Do Nothing
                }
            }
        }

        // Waits after the kills before the menu is told to close its preferences.
        System.Threading.Thread.Sleep(5000);
        //Pipe client
        pipeMenu = SingletonHelper<PipeManager.PipeClient>.Instance;

        //Define arguments
        pipeMenu.Args.Clear();
        pipeMenu.Args.Add(PipeManager.PipeArguments.ApplicationNameValue, "AgilityMenu");
        pipeMenu.Args.Add(PipeManager.PipeArguments.ActionValue, "preferencesclose");

        //Pipe
        pipeMenu.Send(PipeManager.PipeServerName.ServerMenuAgility, 5000);

        System.Threading.Thread.Sleep(5000);
        _log.LogInfo("Preferences", "Client menu close response", pipeMenu.GetResponseServer().Trim());
    }
}
