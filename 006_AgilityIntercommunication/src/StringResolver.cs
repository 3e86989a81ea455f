/// <summary>
/// The obfuscator's string table of this assembly, which the build lacks: each hidden string is named by its number.
/// </summary>
internal static class StringResolver
{
    public static string Decode(int id) => id.ToString();
}
