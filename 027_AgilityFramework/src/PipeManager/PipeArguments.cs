namespace AgilityFramework.PipeManager {
    /// <summary>
    /// Keys of the arguments sent through a <see cref="PipeClient"/>.
    /// </summary>
    public static class PipeArguments {
        public const string ApplicationNameValue = "ApplicationName";
        public const string ActionValue = "Action";
    }
}
