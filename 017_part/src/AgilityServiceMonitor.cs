/// <summary>
/// Runs a Windows service that launches two programs from its own install folder and keeps them
/// alive. Main hands a MonitorService to the service control manager, and the installer class
/// registers it under the same service name to run as LocalSystem with automatic start.
/// MonitorService's constructor resolves both executable paths, OnStart and OnContinue launch them,
/// and OnPause and OnStop kill whichever are still running. While the service runs, a 20 second
/// timer polls both processes and restarts any that have exited, writing event log entries for each
/// outcome. Session changes are written to the event log and collapsed into a one-line state file
/// beside the executable.
/// </summary>
internal static class ServiceHost {
    private static void Main() {
        System.ServiceProcess.ServiceBase[] servicesToRun = new System.ServiceProcess.ServiceBase[]{new MonitorService()};
        // Run blocks on this thread until the service control manager stops the service.
        System.ServiceProcess.ServiceBase.Run(servicesToRun);
    }
}
/// <summary>
/// RunInstaller(true) lets installer tools such as InstallUtil find and run this class when the
/// assembly is installed.
/// </summary>
[System.ComponentModel.RunInstaller(true)]
public sealed class ServiceInstallerSetup : System.Configuration.Install.Installer {
    private System.ServiceProcess.ServiceProcessInstaller serviceProcessInstaller;
    private System.ServiceProcess.ServiceInstaller serviceInstaller;
    private System.ComponentModel.IContainer components = null;
    public ServiceInstallerSetup() {
        InitializeComponent();
    }
    /// <summary>
    /// Attached to the service installer's AfterInstall event but empty, so installation does
    /// nothing extra afterwards.
    /// </summary>
    private void ServiceInstaller_AfterInstall(object sender, System.Configuration.Install.InstallEventArgs e) {
    }
    /// <summary>
    /// Attached to the process installer's AfterInstall event and likewise empty.
    /// </summary>
    private void ServiceProcessInstaller_AfterInstall(object sender, System.Configuration.Install.InstallEventArgs e) {
    }
    protected override void Dispose(bool disposing) {
        // Managed components are released only on an explicit dispose, never from a finalizer, and
        // only when the container exists.
        if (disposing && components != null) {
            components.Dispose();
        }
        base.Dispose(disposing);
    }
    /// <summary>
    /// Username and Password stay null because the LocalSystem account needs no credentials. The
    /// ServiceName uses the same lookup as MonitorService's, and the two must stay equal so the
    /// installed entry matches the running service.
    /// </summary>
    private void InitializeComponent() {
        serviceProcessInstaller = new System.ServiceProcess.ServiceProcessInstaller();
        serviceInstaller = new System.ServiceProcess.ServiceInstaller();
        serviceProcessInstaller.Password = null;
        serviceProcessInstaller.Username = null;
        serviceProcessInstaller.Account = System.ServiceProcess.ServiceAccount.LocalSystem;
        serviceProcessInstaller.AfterInstall += new System.Configuration.Install.InstallEventHandler(ServiceProcessInstaller_AfterInstall);
        serviceInstaller.ServiceName = ServiceSupport.GetString(-647609636);
        serviceInstaller.StartType = System.ServiceProcess.ServiceStartMode.Automatic;
        serviceInstaller.AfterInstall += new System.Configuration.Install.InstallEventHandler(ServiceInstaller_AfterInstall);
        Installers.AddRange(new System.Configuration.Install.Installer[]{serviceProcessInstaller, serviceInstaller});
    }
}
public sealed class MonitorService : System.ServiceProcess.ServiceBase {
    private System.Diagnostics.EventLog eventLog;
    private System.Diagnostics.Process primaryProcess;
    private System.Diagnostics.Process secondaryProcess;
    /// <summary>
    /// Interval is in milliseconds, so 20000 polls the two processes every 20 seconds once started.
    /// </summary>
    private readonly System.Timers.Timer timer = new System.Timers.Timer(){Interval = 20000d};
    private System.ComponentModel.IContainer components = null;
    public MonitorService() {
        // InitializeComponent must run first: it creates primaryProcess and secondaryProcess, and
        // their StartInfo is filled in further down.
        InitializeComponent();
        try {
            CanPauseAndContinue = true;
            CanHandleSessionChangeEvent = true;
            eventLog = new System.Diagnostics.EventLog();
            // An event source has to be registered before entries can be written under it, so it
            // is created once if missing and then bound to the log.
            if (!System.Diagnostics.EventLog.SourceExists(ServiceSupport.GetString(-647609859))) {
                System.Diagnostics.EventLog.CreateEventSource(ServiceSupport.GetString(-647609859), ServiceSupport.GetString(-647609885));
            }
            eventLog.Source = ServiceSupport.GetString(-647609859);
            eventLog.Log = ServiceSupport.GetString(-647609885);
            timer.Elapsed += new System.Timers.ElapsedEventHandler(Timer_Elapsed);
            // BaseDirectory is the folder the service assembly loaded from, so both executables
            // are expected beside it.
            primaryProcess.StartInfo.FileName = System.IO.Path.Combine(System.AppDomain.CurrentDomain.BaseDirectory, ServiceSupport.GetString(-647609903));
            secondaryProcess.StartInfo.FileName = System.IO.Path.Combine(System.AppDomain.CurrentDomain.BaseDirectory, ServiceSupport.GetString(-647609922));
        } catch (System.Exception ex) {
            // Any constructor failure is logged rather than thrown, so the service object is still
            // handed to Run.
            eventLog.WriteEntry(ex.Message, System.Diagnostics.EventLogEntryType.Error, 1);
        }
    }
    protected override void OnStart(string[] args) {
        eventLog.WriteEntry(ServiceSupport.GetString(-647609966), System.Diagnostics.EventLogEntryType.Information, 4);
        primaryProcess.Start();
        secondaryProcess.Start();
        // The timer starts after both processes, so the first check comes 20 seconds later.
        timer.Start();
    }
    protected override void OnContinue() {
        eventLog.WriteEntry(ServiceSupport.GetString(-647610000), System.Diagnostics.EventLogEntryType.Information, 5);
        primaryProcess.Start();
        secondaryProcess.Start();
        // OnPause disables the timer, so here it is turned back on only when it is not already
        // running.
        if (!timer.Enabled) {
            timer.Enabled = true;
            timer.Start();
        }
    }
    protected override void OnPause() {
        eventLog.WriteEntry(ServiceSupport.GetString(-647610032), System.Diagnostics.EventLogEntryType.Warning, 6);
        // Refresh discards cached process data so HasExited reflects the current state; Kill is
        // called only on a process that is still running.
        primaryProcess.Refresh();
        secondaryProcess.Refresh();
        if (!HasExited(primaryProcess)) {
            primaryProcess.Kill();
        }
        if (!HasExited(secondaryProcess)) {
            secondaryProcess.Kill();
        }
        // Stopping the timer keeps the next poll from relaunching the programs while the service
        // is paused.
        timer.Stop();
        timer.Enabled = false;
    }
    protected override void OnStop() {
        eventLog.WriteEntry(ServiceSupport.GetString(-647610049), System.Diagnostics.EventLogEntryType.Warning, 7);
        primaryProcess.Refresh();
        if (!HasExited(primaryProcess)) {
            primaryProcess.Kill();
        }
        secondaryProcess.Refresh();
        if (!HasExited(secondaryProcess)) {
            secondaryProcess.Kill();
        }
        timer.Stop();
    }
    protected override void OnSessionChange(System.ServiceProcess.SessionChangeDescription changeDescription) {
        // Starts as the reason's enum name. Every SessionChangeReason value listed below replaces
        // it with one of five strings, so that name is kept only for a value outside these cases.
        string sessionState = changeDescription.Reason.ToString();
        eventLog.WriteEntry(ServiceSupport.GetString(-647610086) + changeDescription.Reason.ToString() + ServiceSupport.GetString(-647610125) + changeDescription.SessionId.ToString(), System.Diagnostics.EventLogEntryType.Information, 200);
        switch (changeDescription.Reason) {
        // RemoteConnect and SessionLogon share one state. ConsoleConnect, both disconnects and
        // SessionLogoff share another.
        case System.ServiceProcess.SessionChangeReason.RemoteConnect:
        case System.ServiceProcess.SessionChangeReason.SessionLogon:
            sessionState = ServiceSupport.GetString(-647610137);
            break;
        case System.ServiceProcess.SessionChangeReason.ConsoleConnect:
        case System.ServiceProcess.SessionChangeReason.ConsoleDisconnect:
        case System.ServiceProcess.SessionChangeReason.RemoteDisconnect:
        case System.ServiceProcess.SessionChangeReason.SessionLogoff:
            sessionState = ServiceSupport.GetString(-647610157);
            break;
        case System.ServiceProcess.SessionChangeReason.SessionLock:
            sessionState = ServiceSupport.GetString(-647610162);
            break;
        case System.ServiceProcess.SessionChangeReason.SessionUnlock:
            sessionState = ServiceSupport.GetString(-647610181);
            break;
        case System.ServiceProcess.SessionChangeReason.SessionRemoteControl:
            sessionState = ServiceSupport.GetString(-647610186);
            break;
        }
        // The false argument overwrites the file, so it always holds just the latest state as a
        // single line.
        using (System.IO.StreamWriter writer = new System.IO.StreamWriter(System.IO.Path.Combine(System.AppDomain.CurrentDomain.BaseDirectory, ServiceSupport.GetString(-647610214)), false)) {
            writer.WriteLine(sessionState);
        }
    }
    private void Timer_Elapsed(object sender, System.Timers.ElapsedEventArgs e) {
        // Each process is checked on its own. If the primary has exited but the secondary is
        // running, one tick writes a FailureAudit, then Information 101 on a successful restart,
        // then the SuccessAudit.
        primaryProcess.Refresh();
        if (HasExited(primaryProcess)) {
            eventLog.WriteEntry(ServiceSupport.GetString(-647610238), System.Diagnostics.EventLogEntryType.FailureAudit, 100);
            try {
                primaryProcess.Start();
                eventLog.WriteEntry(ServiceSupport.GetString(-647610265), System.Diagnostics.EventLogEntryType.Information, 101);
            } catch (System.Exception ex) {
                // A failed restart is logged with message, source and stack trace and swallowed,
                // so the next tick tries again.
                eventLog.WriteEntry(ServiceSupport.GetString(-647610317) + ex.Message + ServiceSupport.GetString(-647610353) + System.Environment.NewLine + ServiceSupport.GetString(-647610361) + ex.Source + ServiceSupport.GetString(-647610353) + System.Environment.NewLine + ServiceSupport.GetString(-647609356) + ex.StackTrace, System.Diagnostics.EventLogEntryType.Error);
            }
        }
        secondaryProcess.Refresh();
        if (HasExited(secondaryProcess)) {
            eventLog.WriteEntry(ServiceSupport.GetString(-647609384), System.Diagnostics.EventLogEntryType.FailureAudit, 100);
            try {
                secondaryProcess.Start();
                eventLog.WriteEntry(ServiceSupport.GetString(-647609431), System.Diagnostics.EventLogEntryType.Information, 101);
            } catch (System.Exception ex) {
                eventLog.WriteEntry(ServiceSupport.GetString(-647609487) + ex.Message + ServiceSupport.GetString(-647610353) + System.Environment.NewLine + ServiceSupport.GetString(-647610361) + ex.Source + ServiceSupport.GetString(-647610353) + System.Environment.NewLine + ServiceSupport.GetString(-647609356) + ex.StackTrace, System.Diagnostics.EventLogEntryType.Error);
            }
        } else {
            // This SuccessAudit depends only on the secondary process still running.
            eventLog.WriteEntry(ServiceSupport.GetString(-647609543), System.Diagnostics.EventLogEntryType.SuccessAudit, 100);
        }
    }
    /// <summary>
    /// A Process whose last Start failed has no process associated with it, and HasExited then
    /// throws; such a program counts as exited, so the next tick starts it again.
    /// </summary>
    private static bool HasExited(System.Diagnostics.Process process) {
        try {
            return process.HasExited;
        } catch (System.InvalidOperationException) {
            return true;
        }
    }
    private void PrimaryProcess_Exited(object sender, System.EventArgs e) {
        eventLog.WriteEntry(ServiceSupport.GetString(-647610238), System.Diagnostics.EventLogEntryType.Error, 101);
        try {
            primaryProcess.Refresh();
            if (primaryProcess.HasExited) {
                // Before relaunching, the first running process found under this name is killed,
                // and only that one; an empty array skips the kill.
                System.Diagnostics.Process[] running = System.Diagnostics.Process.GetProcessesByName(ServiceSupport.GetString(-647609575));
                if (running.Length >= 1) {
                    running[0].Kill();
                }
                primaryProcess.Start();
            }
            // This success entry is written whether or not the restart branch ran.
            eventLog.WriteEntry(ServiceSupport.GetString(-647610265), System.Diagnostics.EventLogEntryType.Information, 101);
        } catch (System.Exception ex) {
            eventLog.WriteEntry(ServiceSupport.GetString(-647610317) + ex.Message + ServiceSupport.GetString(-647610353) + System.Environment.NewLine + ServiceSupport.GetString(-647610361) + ex.Source + ServiceSupport.GetString(-647610353) + System.Environment.NewLine + ServiceSupport.GetString(-647609356) + ex.StackTrace, System.Diagnostics.EventLogEntryType.Error, 101);
        }
    }
    private void SecondaryProcess_Exited(object sender, System.EventArgs e) {
        eventLog.WriteEntry(ServiceSupport.GetString(-647609384), System.Diagnostics.EventLogEntryType.Error, 101);
        try {
            secondaryProcess.Refresh();
            if (secondaryProcess.HasExited) {
                // Mirrors the primary handler: kill the first match by name, then start the
                // secondary again.
                System.Diagnostics.Process[] running = System.Diagnostics.Process.GetProcessesByName(ServiceSupport.GetString(-647609604));
                if (running.Length >= 1) {
                    running[0].Kill();
                }
                secondaryProcess.Start();
            }
            eventLog.WriteEntry(ServiceSupport.GetString(-647609431), System.Diagnostics.EventLogEntryType.Information, 101);
        } catch (System.Exception ex) {
            eventLog.WriteEntry(ServiceSupport.GetString(-647609487) + ex.Message + ServiceSupport.GetString(-647610353) + System.Environment.NewLine + ServiceSupport.GetString(-647610361) + ex.Source + ServiceSupport.GetString(-647610353) + System.Environment.NewLine + ServiceSupport.GetString(-647609356) + ex.StackTrace, System.Diagnostics.EventLogEntryType.Error, 101);
        }
    }
    protected override void Dispose(bool disposing) {
        if (disposing && components != null) {
            components.Dispose();
        }
        base.Dispose(disposing);
    }
    /// <summary>
    /// Creates the event log and both Process objects and subscribes the Exited handlers. The event
    /// log's setup is bracketed by BeginInit and EndInit, and ServiceName is set to the same value
    /// the installer registers.
    /// </summary>
    private void InitializeComponent() {
        eventLog = new System.Diagnostics.EventLog();
        primaryProcess = new System.Diagnostics.Process();
        secondaryProcess = new System.Diagnostics.Process();
        ((System.ComponentModel.ISupportInitialize)eventLog).BeginInit();
        primaryProcess.StartInfo.Domain = string.Empty;
        primaryProcess.StartInfo.LoadUserProfile = false;
        primaryProcess.StartInfo.Password = null;
        primaryProcess.StartInfo.StandardErrorEncoding = null;
        primaryProcess.StartInfo.StandardOutputEncoding = null;
        primaryProcess.StartInfo.UserName = string.Empty;
        primaryProcess.Exited += new System.EventHandler(PrimaryProcess_Exited);
        secondaryProcess.StartInfo.Domain = string.Empty;
        secondaryProcess.StartInfo.LoadUserProfile = false;
        secondaryProcess.StartInfo.Password = null;
        secondaryProcess.StartInfo.StandardErrorEncoding = null;
        secondaryProcess.StartInfo.StandardOutputEncoding = null;
        secondaryProcess.StartInfo.UserName = string.Empty;
        secondaryProcess.Exited += new System.EventHandler(SecondaryProcess_Exited);
        ServiceName = ServiceSupport.GetString(-647609636);
        ((System.ComponentModel.ISupportInitialize)eventLog).EndInit();
    }
}
