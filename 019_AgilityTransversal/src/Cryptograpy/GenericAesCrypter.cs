using System;
using System.Linq;
using System.Security.Cryptography;
using System.Text;

namespace AgilityTransversal.Cryptograpy
{
    /// <summary>
    /// AES crypter with the given cipher mode, block size, key size and padding. The key is the
    /// SHA-256 hash of the key text cut to the key size; a fresh IV is written in front of every cipher text,
    /// or, when asked, one taken from the SHA-256 hash of the key, so that the same text and key give the same cipher text.
    /// </summary>
    public class GenericAesCrypter : ICryptography
    {
        private readonly string key;
        private readonly CipherMode mode;
        private readonly int blockSize;
        private readonly int keySize;
        private readonly PaddingMode padding;
        private readonly bool ivFromKey;

        public GenericAesCrypter(string key, CipherMode mode, int blockSize, int keySize, PaddingMode padding, bool ivFromKey = false)
        {
            this.key = key;
            this.mode = mode;
            this.blockSize = blockSize;
            this.keySize = keySize;
            this.padding = padding;
            this.ivFromKey = ivFromKey;
        }

        public string Encrypt(string plainText, string password = "")
        {
            using (Aes aes = CreateAes(password))
            {
                if (ivFromKey)
                    using (var sha = SHA256.Create())
                        aes.IV = sha.ComputeHash(aes.Key).Take(blockSize / 8).ToArray();
                else
                    aes.GenerateIV();
                return AesText.Encrypt(aes, aes.IV, plainText);
            }
        }

        public string Decrypt(string cipherText, string password = "")
        {
            byte[] data = Convert.FromBase64String(cipherText);
            using (Aes aes = CreateAes(password))
            {
                byte[] iv = new byte[blockSize / 8];
                Array.Copy(data, iv, iv.Length);
                aes.IV = iv;
                return AesText.Decrypt(aes, data, iv.Length);
            }
        }

        private Aes CreateAes(string password)
        {
            Aes aes = Aes.Create();
            aes.Mode = mode;
            aes.BlockSize = blockSize;
            aes.KeySize = keySize;
            aes.Padding = padding;
            using (var sha = SHA256.Create())
            {
                byte[] hash = sha.ComputeHash(Encoding.UTF8.GetBytes(string.IsNullOrEmpty(password) ? key : password));
                byte[] keyBytes = new byte[keySize / 8];
                Array.Copy(hash, keyBytes, Math.Min(hash.Length, keyBytes.Length));
                aes.Key = keyBytes;
            }
            return aes;
        }
    }
}
