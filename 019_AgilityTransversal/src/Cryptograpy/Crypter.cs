using System;
using System.Security.Cryptography;
using System.Text;

namespace AgilityTransversal.Cryptograpy
{
    /// <summary>
    /// AES crypter whose key is derived from a pass phrase (PBKDF2 with the given hash, salt length,
    /// iterations and key size). A fresh salt is written in front of every cipher text.
    /// </summary>
    public class Crypter : ICryptography
    {
        private readonly string passPhrase;
        private readonly byte[] initVector;
        private readonly int saltLength;
        private readonly int iterations;
        private readonly int keySize;
        private readonly HashAlgorithmName hashAlgorithm;

        public Crypter(string passPhrase, string initVector, int saltLength, int iterations, int keySize, string hashAlgorithm)
        {
            this.passPhrase = passPhrase;
            this.initVector = new byte[16];
            byte[] vector = Encoding.UTF8.GetBytes(initVector ?? string.Empty);
            Array.Copy(vector, this.initVector, Math.Min(vector.Length, 16));
            this.saltLength = saltLength;
            this.iterations = iterations;
            this.keySize = keySize;
            this.hashAlgorithm = new HashAlgorithmName(hashAlgorithm);
        }

        public string Encrypt(string plainText, string password = "")
        {
            byte[] salt = new byte[saltLength];
            using (var random = RandomNumberGenerator.Create())
                random.GetBytes(salt);
            using (Aes aes = CreateAes(password, salt))
                return AesText.Encrypt(aes, salt, plainText);
        }

        public string Decrypt(string cipherText, string password = "")
        {
            byte[] data = Convert.FromBase64String(cipherText);
            byte[] salt = new byte[saltLength];
            Array.Copy(data, salt, saltLength);
            using (Aes aes = CreateAes(password, salt))
                return AesText.Decrypt(aes, data, saltLength);
        }

        private Aes CreateAes(string password, byte[] salt)
        {
            string secret = string.IsNullOrEmpty(password) ? passPhrase : password;
            using (var derive = new Rfc2898DeriveBytes(secret, salt, iterations, hashAlgorithm))
            {
                Aes aes = Aes.Create();
                aes.KeySize = keySize;
                aes.Key = derive.GetBytes(keySize / 8);
                aes.IV = initVector;
                return aes;
            }
        }
    }
}
