using System;
using System.Windows.Controls;

namespace AgilityRecorderComponents.ProcessNodes
{
    /// <summary>
    /// Task node of an automation: its content is shown in a tab of the player.
    /// </summary>
    public static class TaskNode
    {
        /// <summary>
        /// Raised with the playback control as sender when a task needs a new tab.
        /// </summary>
        public static event EventHandler<TabItem> CreateTabEventHandler;
    }
}
