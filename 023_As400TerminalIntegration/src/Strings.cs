namespace As400TerminalIntegration
{
    /// <summary>
    /// Texts of the terminal integration.
    /// </summary>
    internal static class Strings
    {
        /// <summary>
        /// The screen text as the library left it in the buffer, up to the first zero character.
        /// </summary>
        internal const string RowEndPattern = "^[^\\x00]*";
        internal const string ErrorReadingApi = "The terminal library or one of its functions could not be loaded.";
        internal const string ErrorGettingDetailsForApi = "The terminal library did not give its details.";
        internal const string ErrorLoadingApiMethod = "Error loading the terminal library.";
        internal const string HandleToApiDllFailedExceptionMessage = "The terminal library is not loaded.";
        internal const string LogFileName = "As400TerminalIntegration.log";
        internal const string ReturnCodeNotExistedErrorMessage = "Unknown return code.";
        internal const string FreeLibraryFailedException = "The terminal library could not be freed.";
        // Names of the functions the terminal library exports.
        internal const string Action = "Action";
        internal const string GetInfo = "GetInfo";
        internal const string DestroyAPI = "DestroyAPI";
    }
}
