namespace AgilityRecorderComponents.Utility
{
    /// <summary>
    /// Help files of the player.
    /// </summary>
    public static class HelpProvider
    {
        /// <summary>
        /// Called at start-up. No file in the repository holds help files or reads their location, so there is
        /// nothing to update.
        /// </summary>
        public static void UpdateHelpFilesLocation()
        {
        }
    }
}
