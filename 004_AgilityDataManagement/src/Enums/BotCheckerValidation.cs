/*
 * Names the kinds of environment check: file and folder presence, URL access and tags, installed
 * applications and versions, PowerShell and command-line permissions, and TCP connections.
 */
namespace AgilityDataManagement.Enums
{
    public enum BotCheckerValidation
    {
        FileExists,
        FileNotExists,
        FolderExists,
        FolderNotExists,
        UrlCanAccess,
        UrlTagExists,
        ApplicationInstalled,
        ApplicationVersion,
        PowerShellPermission,
        CommandLinePermission,
        TcpConnection,
    }
}
