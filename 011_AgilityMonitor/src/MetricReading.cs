using System;

public sealed class MetricReading
{
	public MetricReading(MetricKind _type, AlertLevel _level, int _value, DateTime _stamp)
	{
		this.kind = _type;
		this.level = _level;
		this.value = _value;
		this.SetTimestamp(_stamp);
	}

	public MetricKind GetKind()
	{
		return this.kind;
	}

	public AlertLevel GetLevel()
	{
		return this.level;
	}

	public int GetValue()
	{
		return this.value;
	}

	public DateTime GetTimestamp()
	{
		return this.timestamp;
	}

	public void SetTimestamp(DateTime value)
	{
		this.timestamp = value;
	}

	private readonly MetricKind kind;

	private readonly AlertLevel level;

	private readonly int value;

	private DateTime timestamp;
}
