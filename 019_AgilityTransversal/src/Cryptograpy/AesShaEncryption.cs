using System.Security.Cryptography;

namespace AgilityTransversal.Cryptograpy
{
    /// <summary>
    /// AES-256 (CBC, PKCS7) whose key is the SHA-256 hash of the key text, or of the key given to the call.
    /// </summary>
    public class AesShaEncryption : ICryptography
    {
        private readonly GenericAesCrypter crypter;

        public AesShaEncryption(string key)
        {
            crypter = new GenericAesCrypter(key, CipherMode.CBC, 128, 256, PaddingMode.PKCS7);
        }

        public string Encrypt(string plainText, string password = "") => crypter.Encrypt(plainText, password);

        public string Decrypt(string cipherText, string password = "") => crypter.Decrypt(cipherText, password);
    }
}
