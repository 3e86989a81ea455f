namespace AgilityFramework {
    /// <summary>
    /// Fixed values of the framework: variable marker, file types and the routes of the Agility server.
    /// </summary>
    public static class Constants {
        public const string SigGlobalVarible = "$";

        public const string ExeFileType = "exe";

        public const string EmptyStringEncoding = "";

        public const string HttpGetConstant = "GET";
        public const string HttpHeaderAuthorization = "Authorization";
        public const string HttpBearerConstant = "Bearer";

        public const string ApiRestUri = "api";

        /// <summary>{0}: automation id.</summary>
        public const string GetAutomationControlRoom_BackendUri = "automation/controlroom/{0}";

        /// <summary>{0}: machine name.</summary>
        public const string MachineConfigurationUri = "machine/configuration/{0}";

        /// <summary>{0}: id, {1}: file name, {2}: version, {3}: server address.</summary>
        public const string DownloadAutoBackendUri = "{3}api/automation/download/{0}/{1}/{2}";

        /// <summary>{0}: id, {1}: file name, {2}: version, {3}: server address.</summary>
        public const string DownloadAutoBackendAgtUri = "{3}api/automation/download/agt/{0}/{1}/{2}";
    }
}
