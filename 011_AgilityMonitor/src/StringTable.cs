/// <summary>
/// The obfuscator's string table of this assembly: each hidden string is named by its number.
/// </summary>
internal static class StringTable
{
    public static string Get(int id) => id.ToString();
}
