/*
 * Polls RAM, CPU and disk every five seconds while a named host process is running. Readings at
 * Warning or Danger against the settings thresholds are collected, and each non-empty batch goes
 * to one AlertNotifier. The readings list is shared by the check methods and Run, which clears it
 * after reporting or on any exception, so a failed cycle carries nothing forward. Disk usage never
 * becomes a reading; above 94 percent it shows a blocking message box instead. Once the host
 * process is gone, the loop ends and the application shuts down.
 */
using System;
using System.Collections.Generic;
using System.Diagnostics;
using System.IO;
using System.Threading;
using System.Windows;
using Microsoft.VisualBasic.Devices;

public sealed class SystemMonitor
{
	public SystemMonitor(MonitorSettings settings)
	{
		this.settings = settings;
		// The drive is the root of the base directory, e.g. a base directory under C:\ gives C:\.
		this.drive = new DriveInfo(this.GetRootPath());
	}

	private MonitorSettings GetSettings()
	{
		return this.settings;
	}

	public void Run()
	{
		AlertNotifier notifier = new AlertNotifier();
		for (;;)
		{
			try
			{
				if (!this.IsHostRunning())
				{
					break;
				}
				this.CheckMemory();
				this.CheckCpu();
				this.CheckDisk();
				if (this.readings.Count != 0)
				{
					notifier.ReportReadings(this.readings);
					this.readings.Clear();
				}
				GC.Collect();
				Thread.Sleep(5000);
			}
			catch (Exception)
			{
				this.readings.Clear();
				Thread.Sleep(5000);
			}
		}
		Application.Current.Shutdown(0);
	}

	private bool IsHostRunning()
	{
		return Process.GetProcessesByName(StringTable.Get(664353551)).Length != 0;
	}

	private void CheckMemory()
	{
		// Both values are converted to MiB, so the units cancel: 16384 total and 4096 available
		// gives 100 - 25 = 75 percent.
		double totalPhysicalMemory = this.computerInfo.TotalPhysicalMemory / 1.048576E+06;
		int ramUsage = (int)(100.0 - this.computerInfo.AvailablePhysicalMemory / 1.048576E+06 / totalPhysicalMemory * 100.0);
		// Danger is checked first, and the return stops a second Warning reading for the same
		// sample.
		if (ramUsage >= this.GetSettings().RamMaxLevel)
		{
			this.readings.Add(new MetricReading(MetricKind.Ram, AlertLevel.Danger, ramUsage, DateTime.Now));
			return;
		}
		if (ramUsage >= this.GetSettings().RamMinLevel)
		{
			this.readings.Add(new MetricReading(MetricKind.Ram, AlertLevel.Warning, ramUsage, DateTime.Now));
		}
	}

	private void CheckCpu()
	{
		// A new counter's first NextValue typically returns 0, so the first cycle reads idle CPU.
		float cpuUsage = this.cpuCounter.NextValue();
		if (cpuUsage >= this.GetSettings().CpuMaxLevel)
		{
			this.readings.Add(new MetricReading(MetricKind.Cpu, AlertLevel.Danger, (int)cpuUsage, DateTime.Now));
			return;
		}
		if (cpuUsage >= this.GetSettings().CpuMinLevel)
		{
			this.readings.Add(new MetricReading(MetricKind.Cpu, AlertLevel.Warning, (int)cpuUsage, DateTime.Now));
		}
	}

	private void CheckDisk()
	{
		long totalDiskMb = this.drive.TotalSize / 1048576L;
		// Free space is cut to whole MiB by integer division before the percentage, and the cast
		// truncates.
		int diskUsage = (int)(100.0 - (double)(this.drive.AvailableFreeSpace / 1048576L) / totalDiskMb * 100.0);
		if (diskUsage > 94)
		{
			MessageBox.Show(StringTable.Get(664353568) + this.drive.Name + StringTable.Get(664353593) + Environment.NewLine + StringTable.Get(664353675), StringTable.Get(664353346), MessageBoxButton.OK, MessageBoxImage.Exclamation);
		}
	}

	private string GetRootPath()
	{
		return AppDomain.CurrentDomain.BaseDirectory.Substring(0, 3);
	}

	private readonly MonitorSettings settings;

	private readonly ComputerInfo computerInfo = new ComputerInfo();

	private readonly PerformanceCounter cpuCounter = new PerformanceCounter("Processor", "% Processor Time", "_Total");

	private List<MetricReading> readings = new List<MetricReading>(3);

	private DriveInfo drive;
}
