namespace AgilityRecorderComponents
{
    /// <summary>
    /// One argument that the launcher hands to the automation as JSON (<c>-p</c> on the command line).
    /// </summary>
    public class Argument
    {
        public string Name { get; set; }

        public string Value { get; set; }
    }
}
