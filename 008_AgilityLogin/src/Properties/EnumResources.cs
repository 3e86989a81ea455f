namespace AgilityLogin.Properties
{
    /// <summary>
    /// Fixed names of the login: log sources, the source name of the studio, the answer of a connection that
    /// finds no server and the separator of the credentials the menu hands over.
    /// </summary>
    public static class EnumResources
    {
        public const string Access = "Access";
        public const string Logout = "Logout";
        public const string AgilityStudio = "agilitystudio";
        public const string AgilityConnectionNotFound = "AgilityConnectionNotFound";
        public const string CredentialSeparator = "<>";
    }
}
