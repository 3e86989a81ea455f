/// <summary>
/// Hidden strings of this assembly: each stays the number it is given.
/// </summary>
internal static class StringTable
{
    internal static string cl(int id) => id.ToString();
}
