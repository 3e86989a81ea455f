/// <summary>
/// Resource a reading measures; AlertNotifier keeps one last-alerted reading per kind.
/// </summary>
public enum MetricKind
{
	Ram = 0,
	Cpu = 1,
	Disk = 2
}
