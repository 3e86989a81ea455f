using System.IO;
using AgilityDataManagement;

namespace AgilityFramework.Playback {
    /// <summary>
    /// The automation a player is running: its file, folder and project configuration.
    /// </summary>
    public static class Global {
        private static DataManagement _automationData;

        public static string AutomationName { get; set; }

        public static string AutomationPath { get; set; }

        /// <summary>
        /// Configuration of the automation, read from AgilityConfiguration.CFG in <see cref="AutomationPath"/>.
        /// </summary>
        public static DataManagement AutomationData {
            get => _automationData ?? (_automationData = new DataManagement(string.IsNullOrWhiteSpace(AutomationPath)
                ? string.Empty
                : Path.Combine(AutomationPath, "AgilityConfiguration.CFG")));
            set => _automationData = value;
        }
    }
}
