namespace AgilityRecorderComponents.Utility
{
    /// <summary>
    /// Sources, titles and captions the player writes to its log and message boxes.
    /// </summary>
    public static class StringsUtility
    {
        public const string Message = nameof(Message);

        public const string MainView = nameof(MainView);

        public const string MainViewModel = nameof(MainViewModel);

        public const string ObtainPifPayload = nameof(ObtainPifPayload);

        public const string SetFormSettings = nameof(SetFormSettings);

        public const string AutoExecError = nameof(AutoExecError);
    }
}
