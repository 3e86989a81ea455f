namespace AgilityHelpers.Properties
{
    /// <summary>
    /// Request keys, action names and texts of the helper host: a key or an action is its own
    /// name. They are constants because TerminalStep uses them as case labels.
    /// </summary>
    internal static class Resources
    {
        // Request keys
        internal const string action = "action";
        internal const string x1 = "x1";
        internal const string y1 = "y1";
        internal const string x2 = "x2";
        internal const string y2 = "y2";
        internal const string ImageSearchPath = "ImageSearchPath";
        internal const string session = "session";
        internal const string session_name = "session_name";
        internal const string dispose_on_execute_action = "dispose_on_execute_action";
        internal const string MaxColumnNumber = "MaxColumnNumber";
        internal const string screen_recognition = "screen_recognition";
        internal const string text = "text";
        internal const string keys = "keys";
        internal const string TimeoutInSeconds = "TimeoutInSeconds";
        internal const string PollingIntervalInSeconds = "PollingIntervalInSeconds";

        // Steps
        internal const string ImageSearch = "ImageSearch";
        internal const string HostAction = "HostAction";

        // Terminal actions
        internal const string launch = "launch";
        internal const string disconnect = "disconnect";
        internal const string GetCursorPosition = "GetCursorPosition";
        internal const string GetScreen = "GetScreen";
        internal const string GetScreenTextRange = "GetScreenTextRange";
        internal const string GetText = "GetText";
        internal const string SearchText = "SearchText";
        internal const string FindText = "FindText";
        internal const string SendKeys = "SendKeys";
        internal const string SetCursorPosition = "SetCursorPosition";
        internal const string WaitScreen = "WaitScreen";

        // Results and texts
        /// <summary>Row and column of a screen position.</summary>
        internal const string Point = "{0},{1}";
        /// <summary>What FindWordInRange gives when no row holds the text.</summary>
        internal const string NotFound = "0";
        internal const string RANotfound = "Text not found in the given range.";
    }

    /// <summary>
    /// Lower-case start of the name of the programs allowed to launch this host.
    /// </summary>
    internal static class NomeExe
    {
        internal const string Assembly = "agility";
    }
}
