/*
 * Holds the pipe server name strings; PipeProcess keys its dictionaries by these fields' names
 * through nameof (for example "ServerSap"), not by their values.
 */
namespace AgilityFramework.PipeManager
{
    public static class PipeServerName
    {
        public static string ServerOpenOfficeCalc = "Agility.WriterDocument.Calc";
        public static string ServerOpenOfficeWriter = "Agility.WriterDocument.Writer";
        public static string ServerSap = "Agility.SAPConnector";
        public static string ServerMenuAgility = "Agility.MenuAgility";
        public static string ServerHelpers = "Agility.Helpers";
        public static string ServerSnippingTool = "Agility.SnippingTool";
        /// <summary>
        /// This field's name is not a key in PipeProcess's dictionaries, so passing it to
        /// PipeProcess.Start throws KeyNotFoundException.
        /// </summary>
        public static string ServerAgilityStudioLogin = "Agility.Studio.Login";
    }
}
