using AgilityLog;
using Newtonsoft.Json;
using Newtonsoft.Json.Linq;
using System.Collections.Concurrent;
using System.IO.Pipes;
using System.Windows;

/// <summary>
/// Interaction logic for HostApplication.xaml
/// </summary>
public sealed partial class HostApplication : Application
{
	/// <summary>
	/// Empty constructor. The matching XAML declares no resources.
	/// </summary>
	public HostApplication()
	{
	}
}
