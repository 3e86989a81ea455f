using System;
using System.IO;
using System.Security.Cryptography;
using System.Text;

namespace AgilityTransversal.Cryptograpy
{
    /// <summary>
    /// The cipher-text form both AES crypters share: Base64 of a clear prefix (salt or IV) followed by the
    /// AES output of the UTF-8 text.
    /// </summary>
    internal static class AesText
    {
        public static string Encrypt(Aes aes, byte[] prefix, string plainText)
        {
            using (var output = new MemoryStream())
            {
                output.Write(prefix, 0, prefix.Length);
                using (var crypto = new CryptoStream(output, aes.CreateEncryptor(), CryptoStreamMode.Write))
                {
                    byte[] data = Encoding.UTF8.GetBytes(plainText);
                    crypto.Write(data, 0, data.Length);
                }
                return Convert.ToBase64String(output.ToArray());
            }
        }

        public static string Decrypt(Aes aes, byte[] data, int prefixLength)
        {
            using (var output = new MemoryStream())
            {
                using (var crypto = new CryptoStream(output, aes.CreateDecryptor(), CryptoStreamMode.Write))
                    crypto.Write(data, prefixLength, data.Length - prefixLength);
                return Encoding.UTF8.GetString(output.ToArray());
            }
        }
    }
}
