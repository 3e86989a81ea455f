using System.Windows.Controls;

namespace AgilityLogViewer.Models
{
    /// <summary>
    ///     Action Tab Item Class
    /// </summary>
    public class ActionTabItem
    {
        // Properties
        /// <summary>
        ///     Get or Set the Header
        /// </summary>
        public string Header { get; set; }

        /// <summary>
        ///     Get or Set the User Control Content
        /// </summary>
        public UserControl Content { get; set; }
    }
}
