/// <summary>
/// Severity of a reading; AlertNotifier alerts when a metric's level changes.
/// </summary>
public enum AlertLevel
{
	Info = 0,
	Warning = 1,
	Danger = 2
}
