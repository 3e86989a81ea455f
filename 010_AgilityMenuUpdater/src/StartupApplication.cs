using System.Windows;

public sealed partial class StartupApplication : Application
{
}
