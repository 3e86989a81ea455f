using System;
using System.Windows;

public sealed class StartupApplication : Application
{
    public void ConfigureStartupUri()
    {
        // Must run before Run so the startup window is loaded.
        StartupUri = new Uri(StringTable.Get(1622784670), UriKind.Relative);
    }

    /// <summary>
    /// WPF requires an STA thread for the UI.
    /// </summary>
    [STAThread]
    public static void Main()
    {
        StartupApplication app = new StartupApplication();
        app.ConfigureStartupUri();
        app.Run();
    }
}
