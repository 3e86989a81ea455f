namespace Shell
{
    /// <summary>
    /// Strings of the player kept behind numbers.
    /// </summary>
    internal static class StackGuard
    {
        internal static string bi(int id)
        {
            return id.ToString();
        }
    }
}
