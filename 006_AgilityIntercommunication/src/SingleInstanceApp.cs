/*
 * A WPF entry point that allows one running instance, except when launched with a wait argument,
 * in which case it first waits for another process to disappear.
 */
using System;
using System.Diagnostics;
using System.Linq;
using System.Threading;
using System.Windows;

public sealed class SingleInstanceApp : Application
{
    public SingleInstanceApp()
    {
        // With that argument, it polls every 100 ms until no process with the name
        // HandleServiceCommand uses for the service remains, then skips the instance checks.
        if (Environment.GetCommandLineArgs().Contains(StringResolver.Decode(-896876530)))
        {
            while (Process.GetProcessesByName(StringResolver.Decode(-896876519)).Length != 0)
            {
                Thread.Sleep(100);
            }
            return;
        }

        bool createdNew;
        // Exits if the named mutex already existed or another process shares this name; the mutex
        // is closed right after these checks.
        Mutex instanceMutex = new Mutex(true, StringResolver.Decode(-896876510), out createdNew);
        if (!createdNew)
        {
            CloseAndExit();
        }
        else if (Process.GetProcessesByName(Process.GetCurrentProcess().ProcessName).Length > 1)
        {
            CloseAndExit();
        }
        instanceMutex.Close();

        void CloseAndExit()
        {
            instanceMutex.Close();
            Environment.Exit(0);
        }
    }

    public void InitializeComponent()
    {
        StartupUri = new Uri(StringResolver.Decode(-896876478), UriKind.Relative);
    }

    [STAThread]
    public static void Main()
    {
        SingleInstanceApp app = new SingleInstanceApp();
        app.InitializeComponent();
        app.Run();
    }
}
