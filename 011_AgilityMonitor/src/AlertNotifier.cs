/*
 * Turns batches of metric readings into alerts, sending one when a metric's level differs from the
 * last alerted level, or when the same level has lasted over an hour. lastAlerts keeps exactly one
 * reading per kind and is seeded at Info, so the first Warning or Danger of each kind alerts.
 * Before each send, the caller waits up to ten seconds on the signal, then the message goes out on
 * a worker task.
 */
using System;
using System.Collections.Generic;
using System.Linq;
using System.Threading;
using System.Threading.Tasks;
using AgilityFramework.PipeManager;

public sealed partial class AlertNotifier
{
	public AlertNotifier()
	{
		this.signal = new AutoResetEvent(false);
		this.lastAlerts = new List<MetricReading>(3)
		{
			new MetricReading(MetricKind.Ram, AlertLevel.Info, 0, DateTime.Now),
			new MetricReading(MetricKind.Cpu, AlertLevel.Info, 0, DateTime.Now),
			new MetricReading(MetricKind.Disk, AlertLevel.Info, 0, DateTime.Now)
		};
	}

	public void ReportReadings(List<MetricReading> readings)
	{
		foreach (MetricReading reading in readings)
		{
			// If no entry matched, previous would be null, and ShouldAlert treats null as a level
			// change.
			MetricReading previous = Enumerable.FirstOrDefault<MetricReading>(this.lastAlerts, (MetricReading l) => l.GetKind() == reading.GetKind());
			if (this.ShouldAlert(reading, previous))
			{
				this.SendAlert("🤖 Server Monitor Alert 🤖", string.Format("{0} is {1} [{2}%]", reading.GetKind(), reading.GetLevel(), reading.GetValue()));
				// Replacing rather than appending keeps one entry per kind, so the next comparison
				// is against this alert.
				this.lastAlerts.Remove(previous);
				this.lastAlerts.Add(reading);
			}
		}
	}

	private bool ShouldAlert(MetricReading current, MetricReading previous)
	{
		AlertLevel? previousLevel = ((previous != null) ? new AlertLevel?(previous.GetLevel()) : null);
		// True unless previous exists with the same level, e.g. Warning after Info alerts
		// immediately.
		if (!(current.GetLevel() == previousLevel.GetValueOrDefault() & previousLevel != null))
		{
			return true;
		}
		// An equal timestamp means the very same reading, so it never re-alerts.
		if (current.GetLevel() != previous.GetLevel() || !(current.GetTimestamp() != previous.GetTimestamp()))
		{
			return false;
		}
		// Measured from the last alert, since lastAlerts only changes on alert: Danger alerted at
		// 10:00 repeats at 11:01 but not at 10:30.
		return current.GetTimestamp() - previous.GetTimestamp() > new TimeSpan(1, 0, 0);
	}

	private void SendAlert(string title, string message)
	{
		AlertNotifier.MessageContext context = new AlertNotifier.MessageContext();
		context.owner = this;
		context.title = title;
		context.body = message;
		this.signal.WaitOne(10000);
		Task.Run(new Action(context.Send));
	}

	private PipeClient pipeClient;

	private AutoResetEvent signal;

	private readonly List<MetricReading> lastAlerts;

	private sealed partial class MessageContext
	{
		public AlertNotifier owner;

		public string title;

		public string body;
	}
}
