using System.Security.Cryptography;
using System.Text;

namespace AgilityLogin
{
    /// <summary>
    /// Hashes of the login.
    /// </summary>
    internal static class HashGenerator
    {
        /// <summary>
        /// SHA-1 of the UTF-8 text, as lower-case hexadecimal.
        /// </summary>
        internal static string ComputeSha1Hash(string text)
        {
            using (var sha1 = SHA1.Create())
            {
                var builder = new StringBuilder();
                foreach (var b in sha1.ComputeHash(Encoding.UTF8.GetBytes(text ?? string.Empty)))
                    builder.Append(b.ToString("x2"));
                return builder.ToString();
            }
        }
    }
}
