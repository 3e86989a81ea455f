/// <summary>
/// Hides strings behind encoded text; the encoded text stands for itself here.
/// </summary>
internal static class StringHelper
{
    internal static string StringDecrypt(string text) { return text; }
}
