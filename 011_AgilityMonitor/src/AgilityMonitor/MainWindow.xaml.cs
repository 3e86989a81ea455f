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
    }

    /// <summary>
    /// Interaction logic for MainWindow.xaml
    /// </summary>
    public partial class MainWindow : Window
    {
        public MainWindow()
        {
            InitializeComponent();

            var checker = new PerformanceChecker(GetArguments());
            checker.RunChecker();
        }

        /// <summary>
        /// Only the token right after "--args" is read, and it must be a JSON object. When the flag
        /// is absent the user is told, shutdown is requested and null is returned, which the
        /// constructor still receives.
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
                return JsonConvert.DeserializeObject<MonitorArguments>(args);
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
