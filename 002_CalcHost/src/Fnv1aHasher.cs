using System.Windows;

/// <summary>
/// Hash Code
/// </summary>
internal sealed class Fnv1aHasher
{
    #region - Methods -

    /// <summary>
    /// 32-bit FNV-1a: the character is XORed in before the multiply, and arithmetic wraps in
    /// unchecked uint. Null returns 0, while an empty string returns the offset basis.
    /// </summary>
    internal static uint ComputeFnvHash(string value)
    {
        uint hash = 0;
        if (value != null)
        {
            hash = 2166136261;
            for (int i = 0; i < value.Length; ++i)
            {
                hash = ((value[i] ^ hash) * 16777619);
            }
        }
        return hash;
    }
    #endregion
}
