namespace AgilityLogViewer.Models
{
    public class LogViewer
    {
        // Properties

        /// <summary>
        ///     Get or Set the Line of the Log
        /// </summary>
        public string LineLog { get; set; }

        /// <summary>
        ///     Get or Set the Date of log
        /// </summary>
        public string Date { get; set; }

        /// <summary>
        ///     Get or Set the Level of Log
        /// </summary>
        public string Level { get; set; }

        /// <summary>
        ///     Get or Set the New Word
        /// </summary>
        public string Word { get; set; }
    }
}
