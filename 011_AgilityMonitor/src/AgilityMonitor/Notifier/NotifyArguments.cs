/*
 * Carries one notice: its type, level, integer percentage and time. Notifier compares level and
 * time to decide whether to send it, and joins type, level and value into the pipe message. Only
 * NotifyTime can be changed after construction.
 */
using System;

namespace AgilityMonitor.Notifier
{
    public class NotifyArguments
    {
        public NotifyArguments(NotifyType type, NotifyLevel notifyLevel, int notifyValue, DateTime notifyTime)
        {
            NotifyType = type;
            NotifyLevel = notifyLevel;
            NotifyValue = notifyValue;
            NotifyTime = notifyTime;
        }
        public NotifyType NotifyType { get; }

        public NotifyLevel NotifyLevel { get; }

        public int NotifyValue { get; }

        public DateTime NotifyTime { get; set; }
    }

    public enum NotifyType
    {
        Ram,
        Cpu,
        Disk
    }

    public enum NotifyLevel
    {
        Info,
        Warning,
        Danger
    }
}
