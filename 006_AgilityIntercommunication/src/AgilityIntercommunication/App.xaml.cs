/*
 * Keeps one copy of the app running: the constructor exits the process if the named mutex already
 * exists or another same-named process runs, unless a command-line flag makes it wait instead.
 */
using System;
using System.Diagnostics;
using System.Linq;
using System.Threading;

namespace AgilityIntercommunication
{
    public partial class App
    {
        public App()
        {
            // Started by the service hand-over command: waits for the service to end, without the single-instance check.
            if ( Environment.GetCommandLineArgs().Contains(StringResolver.Decode(-896876530)) )
            {
                while ( Process.GetProcessesByName(StringResolver.Decode(-896876519)).Length != 0 ) Thread.Sleep(100);
                return;
            }

            Mutex mutex = new Mutex(true, "AgilityIntercommunication", out var createdNew);
            if (!createdNew)
            {
                Bye(ref mutex);
            }
            else if (Process.GetProcessesByName(Process.GetCurrentProcess().ProcessName).Length > 1) 
            { 
                Bye(ref mutex);
            }
            mutex.Close();
        }

        private static void Bye(ref Mutex mutex)
        {
            mutex.Close();
            Environment.Exit(0);
        }
    }
}
