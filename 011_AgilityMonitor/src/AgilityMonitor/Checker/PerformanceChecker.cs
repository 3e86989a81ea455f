/*
 * Polls the machine every five seconds for as long as a process named Menu_Agility exists, then
 * shuts the application down. Each cycle reads RAM and CPU use and, when a reading reaches the
 * configured levels, queues a Warning or Danger notice in a shared list that the Notifier receives
 * as one batch before the list is cleared. Disk use is not queued; it is checked against a fixed
 * limit and shown directly in a blocking message box. The drive checked is fixed when the object
 * is built.
 */
using System;
using System.Collections.Generic;
using System.Diagnostics;
using System.IO;
using System.Threading;
using Microsoft.VisualBasic.Devices;
using System.Windows;
using AgilityMonitor.Notifier;
using NotifyArguments = AgilityMonitor.Notifier.NotifyArguments;
using NotifyLevel = AgilityMonitor.Notifier.NotifyLevel;
using NotifyType = AgilityMonitor.Notifier.NotifyType;

namespace AgilityMonitor.Checker
{
    public class PerformanceChecker
    {
        private const string MenuAgilityName = "Menu_Agility";
        private MonitorArguments Monitor { get; }
        private readonly ComputerInfo computerInfo = new();
        /// <summary>
        /// The first NextValue call returns 0 because the counter needs two samples, so the first
        /// cycle never reports CPU; later calls cover the five-second sleep between cycles.
        /// </summary>
        private readonly PerformanceCounter cpuCounter = new("Processor", "% Processor Time", "_Total");
        private DriveInfo AgilityInstalllationDisk;
        /// <summary>
        /// RamChecker and CpuChecker each add at most one notice per cycle and DiskChecker adds
        /// none, so the list holds at most two entries.
        /// </summary>
        private List<NotifyArguments> NotifyList = new(3);

        public PerformanceChecker(MonitorArguments monitor)
        {
            Monitor = monitor;
            // Holds a drive root such as "C:\" taken from the application's own folder.
            AgilityInstalllationDisk = new DriveInfo(GetAgilityInstallationDisk());
        }

        /// <summary>
        /// Runs on the UI thread and blocks it until the main application's process disappears,
        /// then shuts down. Exceptions are swallowed; a cycle that throws drops its notices and still
        /// sleeps five seconds.
        /// </summary>
        public void RunChecker()
        {
            var notifier = new Notifier.Notifier();
            while (true)
            {
                try
                {
                    // Once the process is gone, the loop breaks and shutdown follows.
                    if (IsMenuAgilityRunning())
                    {
                        RamChecker();

                        CpuChecker();

                        DiskChecker();

                        // The list is cleared after a send, or when the cycle throws, so notices
                        // never carry over between cycles.
                        if (NotifyList.Count != 0)
                        {
                            notifier.SendNotifications(NotifyList);
                            NotifyList.Clear();
                        }

                        GC.Collect();
                        Thread.Sleep(5000);
                        continue;
                    }

                    break;
                }
                catch (Exception)
                {
                    //ignore
                    NotifyList.Clear();
                    Thread.Sleep(5000);
                }
            }

            Application.Current.Shutdown();
        }

        private bool IsMenuAgilityRunning()
        {
            return Process.GetProcessesByName(MenuAgilityName).Length != 0;
        }

        private void RamChecker()
        {
            var totalMemoryMb = computerInfo.TotalPhysicalMemory / (1024 * 1024.0);
            // Percentage of memory in use, truncated toward zero. Example: 16384 MB total and 4096
            // MB available gives 100 - 25 = 75.
            var ramUsage = (int) (100 - computerInfo.AvailablePhysicalMemory / (1024 * 1024.0) / totalMemoryMb * 100);
            // Danger is tested first and returns early, so one reading yields one notice, never
            // both levels.
            if (ramUsage >= Monitor.RamMaxLevel)
            {
                NotifyList.Add(new NotifyArguments(NotifyType.Ram, NotifyLevel.Danger, ramUsage, DateTime.Now));
                return;
            }

            // RamMinLevel is the warning threshold; readings below it add nothing.
            if (ramUsage >= Monitor.RamMinLevel)
            {
                NotifyList.Add(new NotifyArguments(NotifyType.Ram, NotifyLevel.Warning, ramUsage, DateTime.Now));
            }
        }

        private void CpuChecker()
        {
            var cpuUsage = cpuCounter.NextValue();
            if (cpuUsage >= Monitor.CpuMaxLevel)
            {
                NotifyList.Add(new NotifyArguments(NotifyType.Cpu, NotifyLevel.Danger, (int) cpuUsage, DateTime.Now));
                return;
            }

            if (cpuUsage >= Monitor.CpuMinLevel)
            {
                NotifyList.Add(new NotifyArguments(NotifyType.Cpu, NotifyLevel.Warning, (int) cpuUsage, DateTime.Now));
            }
        }

        private void DiskChecker()
        {
            var totalDiskMb = AgilityInstalllationDisk.TotalSize / 1048576;
            // totalDiskMb is whole megabytes from integer division. Example: 512000 MB total and
            // 20480 MB free gives 100 - 4 = 96, which passes the check below.
            var diskUsage = (int) (100 - AgilityInstalllationDisk.AvailableFreeSpace / 1048576.0 / totalDiskMb * 100);
            // Fires at 95 percent or more after truncation. The box blocks the loop until
            // dismissed and reappears every cycle while usage stays that high.
            if (diskUsage > 94)
            {
                MessageBox.Show($"The system disk "+AgilityInstalllationDisk.Name+" has more than 95% usage and will be full soon, Agility will stop working, " +
                                $"{Environment.NewLine}Please delete some files to get more space in disk",
                    "Agility Monitor Warning",
                    MessageBoxButton.OK,
                    MessageBoxImage.Warning);
            }
        }
        private string GetAgilityInstallationDisk()
        {
            // The first three characters of the base directory, e.g. "C:\" for an application
            // under C:\Program Files.
            return AppDomain.CurrentDomain.BaseDirectory.Substring(0, 3);
        }

    }
}
