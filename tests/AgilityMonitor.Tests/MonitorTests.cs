using System.Collections.Concurrent;
using System.Collections.Generic;
using System.Diagnostics;
using System.Reflection;
using AgilityFramework.PipeManager;
using AgilityMonitor.Checker;
using AgilityMonitor.Notifier;
using Xunit;

namespace AgilityMonitor.Tests
{
    public class MonitorTests
    {
        [Fact]
        public void LevelsOfTheMenuAreReadAsWarningAndDangerLevels()
        {
            var levels = MonitorArguments.Parse("70;90;75;91");
            Assert.Equal(new[] { 70, 90, 75, 91 }, new[] { levels.RamMinLevel, levels.RamMaxLevel, levels.CpuMinLevel, levels.CpuMaxLevel });
            Assert.Equal(91, MonitorArguments.Parse(@"{""CpuMaxLevel"":91}").CpuMaxLevel);
        }

        /// <summary>One RAM reading of the checker under the given levels.</summary>
        private static List<NotifyArguments> ReadRam(string levels)
        {
            var checker = new PerformanceChecker(MonitorArguments.Parse(levels));
            typeof(PerformanceChecker).GetMethod("RamChecker", BindingFlags.NonPublic | BindingFlags.Instance).Invoke(checker, null);
            return (List<NotifyArguments>)typeof(PerformanceChecker).GetField("NotifyList", BindingFlags.NonPublic | BindingFlags.Instance).GetValue(checker);
        }

        [Fact]
        public void ReadingThatCrossesALevelIsSentOncePerLevelToTheMenuPipe()
        {
            // A name of this test run, so that no other program's pipe answers in its place.
            PipeServerName.ServerMenuAgility = "Agility.MenuAgility.Monitor" + Process.GetCurrentProcess().Id;
            var received = new BlockingCollection<Dictionary<string, string>>();
            var server = new PipeServer(PipeServerName.ServerMenuAgility);
            server.PipeAction += args =>
            {
                received.Add(new Dictionary<string, string>(args));
                server.Response("OK");
            };
            server.Listen();

            var notifier = new Notifier.Notifier();
            notifier.SendNotifications(ReadRam("0;0;101;101"));
            Assert.True(received.TryTake(out var message, 20000));
            Assert.Equal("Execute", message["Action"]);
            Assert.Equal("AGT_SENDNOTIFICATION", message["Topic"]);
            Assert.StartsWith("Ram;Danger;", message["Args"]);

            notifier.SendNotifications(ReadRam("0;101;101;101"));
            Assert.True(received.TryTake(out message, 20000));
            Assert.StartsWith("Ram;Warning;", message["Args"]);

            notifier.SendNotifications(ReadRam("0;101;101;101"));
            Assert.False(received.TryTake(out message, 1500));
            server.Dispose();
        }
    }
}
