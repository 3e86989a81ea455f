using System.Collections.Generic;

namespace AgilityRecorderComponents.Utility
{
    /// <summary>
    /// State shared by the player and the automation it runs.
    /// </summary>
    public static class RecorderConstants
    {
        /// <summary>
        /// Arguments given by the launcher.
        /// </summary>
        public static List<Argument> Arguments { get; set; } = new List<Argument>();

        /// <summary>
        /// Folder of the automation file being run.
        /// </summary>
        public static string ProjectFolder { get; set; }
    }
}
