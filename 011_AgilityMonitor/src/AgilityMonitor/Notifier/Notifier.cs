/*
 * Forwards RAM, CPU and disk notices over a named pipe and holds back repeats. It keeps one
 * last-sent notice per type, seeded at Info level. A notice is sent when its level differs from
 * the last one of its type, or when the level matches and more than an hour has passed. Sends run
 * on background tasks, and an AutoResetEvent spaces them by making each send wait for the previous
 * one to signal.
 */
using System;
using System.Collections.Generic;
using System.Linq;
using AgilityFramework.PipeManager;
using System.Threading.Tasks;
using System.Threading;

namespace AgilityMonitor.Notifier
{
    public class Notifier
    {
        /// <summary>
        /// Starts unset, so the first send waits the full ten seconds before its task starts.
        /// </summary>
        private AutoResetEvent resetEvent = new AutoResetEvent(false);

        private const string AgilityDdeService = "AGT_DDE_Service";

        private PipeClient pipe;

        /// <summary>
        /// Info seeds ensure that the first Warning or Danger of each type differs in level and is
        /// sent.
        /// </summary>
        private readonly List<NotifyArguments> lastNotifications = new(3)
        {
            new NotifyArguments(NotifyType.Ram, NotifyLevel.Info, 0, DateTime.Now),
            new NotifyArguments(NotifyType.Cpu, NotifyLevel.Info, 0, DateTime.Now),
            new NotifyArguments(NotifyType.Disk, NotifyLevel.Info, 0, DateTime.Now)
        };

        public void SendNotifications(List<NotifyArguments> notifications)
        {
            foreach (var currentNotification in notifications)
            {
                var lastNotification = lastNotifications.FirstOrDefault(x => x.NotifyType == currentNotification.NotifyType);

                if (IsValidNotification(currentNotification, lastNotification))
                {
                    SendDdeMessage("AGT_SENDNOTIFICATION",
                        $"{currentNotification.NotifyType};{currentNotification.NotifyLevel};{currentNotification.NotifyValue}");
                    // Replaces the stored entry for this type. Only sent notices are stored, so
                    // the one-hour window counts from the last send.
                    lastNotifications.Remove(lastNotification);
                    lastNotifications.Add(currentNotification);
                }
            }

        }

        private bool IsValidNotification(NotifyArguments currentNotification, NotifyArguments? lastNotification)
        {
            // A missing entry gives null here, which differs from every level and counts as a
            // change.
            if (currentNotification.NotifyLevel != lastNotification?.NotifyLevel)
            {
                return true;
            }

            // Example: a Warning sent at 10:00 blocks a same-level Warning at 10:30, but one at
            // 11:05 is sent.
            if (currentNotification.NotifyLevel ==
                lastNotification.NotifyLevel
                && currentNotification.NotifyTime
                != lastNotification.NotifyTime)
            {
                return currentNotification.NotifyTime.Subtract(lastNotification.NotifyTime) >
                    TimeSpan.FromHours(1);
            }

            return false;
        }

        private void SendDdeMessage(string key = "AGT_SENDNOTIFICATION", string value = "")
        {
            // If no signal comes within ten seconds, the send goes ahead anyway.
            resetEvent.WaitOne(10000);
            // Returns at once; the caller does not wait for the pipe exchange.
            Task.Run(() =>
            {
                pipe = AgilityFramework.SingletonHelper<PipeClient>.Instance;
                pipe.Args.Clear();
                pipe.Args.Add("Action", "Execute");
                pipe.Args.Add("Topic", key);
                pipe.Args.Add("Args", value);
                pipe.Send(PipeServerName.ServerMenuAgility, 1000);
                pipe.GetResponseServer();
                // Releases the next waiting send.
                resetEvent.Set();
            });
        }
    }
}
