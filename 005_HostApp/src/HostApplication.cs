using System;
using System.Windows;

/// <summary>
/// Start of the helper host: opens HostApp.MainWindow.
/// </summary>
public sealed class HostApplication : Application
{
    /// <summary>
    /// WPF requires an STA thread for the UI.
    /// </summary>
    [STAThread]
    public static void Main()
    {
        new HostApplication().Run(new HostApp.MainWindow());
    }
}
