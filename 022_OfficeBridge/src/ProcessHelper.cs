using System.Diagnostics;
using System.Linq;

internal static class ProcessHelper
{
    /// <summary>
    /// False when the owner process is gone, so its helper closes too.
    /// </summary>
    public static bool IsProcessOwnerRunning(Process[] processes)
    {
        return processes.Any();
    }
}
