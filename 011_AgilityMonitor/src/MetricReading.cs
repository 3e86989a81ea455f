/*
 * Holds one sampled metric: its kind, severity, whole-number percentage and sample time. Only the
 * timestamp can change after construction.
 */
using System;

public sealed class MetricReading
{
	public MetricReading(MetricKind kind, AlertLevel level, int value, DateTime timestamp)
	{
		this.kind = kind;
		this.level = level;
		this.value = value;
		this.SetTimestamp(timestamp);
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

	/// <summary>
	/// Only mutable member; the constructor also sets the timestamp through here.
	/// </summary>
	public void SetTimestamp(DateTime value)
	{
		this.timestamp = value;
	}

	private readonly MetricKind kind;

	private readonly AlertLevel level;

	private readonly int value;

	private DateTime timestamp;
}
