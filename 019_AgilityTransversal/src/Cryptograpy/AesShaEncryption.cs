using System.Security.Cryptography;

namespace AgilityTransversal.Cryptograpy
{
    /// <summary>
    /// AES-256 (CBC, PKCS7) whose key is the SHA-256 hash of the key text, or of the key given to the call; its IV
    /// comes from the key, so the same text and key always give the same cipher text (callers compare it).
    /// </summary>
    public class AesShaEncryption : ICryptography
    {
        private readonly GenericAesCrypter crypter;

        public AesShaEncryption(string key)
        {
            crypter = new GenericAesCrypter(key, CipherMode.CBC, 128, 256, PaddingMode.PKCS7, true);
        }

        public string Encrypt(string plainText, string password = "") => crypter.Encrypt(plainText, password);

        public string Decrypt(string cipherText, string password = "") => crypter.Decrypt(cipherText, password);
    }
}
