using System;
using System.CodeDom.Compiler;
using System.Diagnostics;
using System.Windows;

public sealed class MonitorApp : Application
{
	[GeneratedCode("PresentationBuildTasks", "4.0.0.0")]
	[DebuggerNonUserCode]
	public void ConfigureStartupUri()
	{
		base.StartupUri = new Uri(StringTable.Get(664353605), UriKind.Relative);
	}

	[STAThread]
	[DebuggerNonUserCode]
	[GeneratedCode("PresentationBuildTasks", "4.0.0.0")]
	public static void Main()
	{
		MonitorApp app = new MonitorApp();
		app.Run(new AgilityMonitor.MainWindow());
	}
}
