using System;
using AgilityMonitor.Checker;
using Newtonsoft.Json;
using System.Windows;

namespace AgilityMonitor
{
    /// <summary>
    /// Thresholds are percentages; for each resource the Min level triggers a warning and the Max
    /// level triggers a danger notice.
    /// </summary>
    public class MonitorArguments
    {
        public int RamMinLevel { get; set; }

        public int RamMaxLevel { get; set; }

        public int CpuMinLevel { get; set; }

        public int CpuMaxLevel { get; set; }

        /// <summary>
        /// Reads the levels as AutosManager writes them, "ramWarning;ramDanger;cpuWarning;cpuDanger";
        /// any other text is read as JSON.
        /// </summary>
        public static MonitorArguments Parse(string text)
        {
            var levels = text.Split(';');
            if (levels.Length != 4) return JsonConvert.DeserializeObject<MonitorArguments>(text);
            return new MonitorArguments { RamMinLevel = int.Parse(levels[0]), RamMaxLevel = int.Parse(levels[1]), CpuMinLevel = int.Parse(levels[2]), CpuMaxLevel = int.Parse(levels[3]) };
        }
    }

    /// <summary>
    /// Interaction logic for MainWindow.xaml
    /// </summary>
    public partial class MainWindow : Window
    {
        public MainWindow()
        {
            InitializeComponent();

            var arguments = GetArguments();
            if (arguments == null) return;
            var checker = new PerformanceChecker(arguments);
            checker.RunChecker();
        }

        /// <summary>
        /// Only the token right after "--args" is read (see <see cref="MonitorArguments.Parse"/>). When the flag
        /// is absent the user is told, shutdown is requested and null is returned.
        /// </summary>
        private MonitorArguments? GetArguments()
        {
            var args = "";

            var existArgs = false;

            foreach (var arg in Environment.GetCommandLineArgs())
            {
                if (existArgs)
                {
                    args = arg;
                    break;
                }

                // This test runs after the existArgs check, so the flag itself is never taken as
                // the value.
                if (arg == "--args")
                {
                    existArgs = true;
                }
            }

            if (existArgs)
            {
                return MonitorArguments.Parse(args);
            }

            MessageBox.Show(
                "Agility Monitor cannot get the Arguments to monitor machine performance",
                "Agility Monitor Error",
                MessageBoxButton.OK,
                MessageBoxImage.Error);
            Application.Current.Shutdown();
            return null;
        }
    }
}
