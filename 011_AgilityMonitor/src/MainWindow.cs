using System;
using System.CodeDom.Compiler;
using System.ComponentModel;
using System.Diagnostics;
using System.Windows;
using System.Windows.Markup;
using Newtonsoft.Json;

public sealed class MainWindow : Window, IComponentConnector
{
	public MainWindow()
	{
		this.InitializeComponent();
		MonitorSettings settings = this.LoadSettings();
		if (settings == null)
		{
			return;
		}
		new SystemMonitor(settings).Run();
	}

	private MonitorSettings LoadSettings()
	{
		string args = string.Empty;
		bool existArgs = false;
		foreach (string arg in Environment.GetCommandLineArgs())
		{
			if (existArgs)
			{
				args = arg;
				break;
			}
			if (arg == StringTable.Get(664353376))
			{
				existArgs = true;
			}
		}
		if (existArgs)
		{
			return JsonConvert.DeserializeObject<MonitorSettings>(args);
		}
		MessageBox.Show(StringTable.Get(664353391), StringTable.Get(664353341), MessageBoxButton.OK, MessageBoxImage.Hand);
		Application.Current.Shutdown();
		return null;
	}

	[GeneratedCode("PresentationBuildTasks", "4.0.0.0")]
	[DebuggerNonUserCode]
	public void InitializeComponent()
	{
		if (this.contentLoaded)
		{
			return;
		}
		this.contentLoaded = true;
		Uri uri = new Uri(StringTable.Get(664353497), UriKind.Relative);
		Application.LoadComponent(this, uri);
	}

	[GeneratedCode("PresentationBuildTasks", "4.0.0.0")]
	[EditorBrowsable(EditorBrowsableState.Never)]
	[DebuggerNonUserCode]
	void IComponentConnector.Connect(int connectionId, object target)
	{
		this.contentLoaded = true;
	}

	private bool contentLoaded;
}
