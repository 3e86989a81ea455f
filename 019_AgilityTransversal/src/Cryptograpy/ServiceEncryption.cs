using System;
using System.IO;
using System.Linq;
using System.Security.Cryptography;
using System.Text;

namespace AgilityTransversal.Cryptograpy
{
    public static class ServiceEncryption
    {
        public static readonly Crypter InternalEncryption = new Crypter("INTERNAL_PASSPHRASE_PLACEHOLDER", "INIT_VECTOR_PLACEHOLDER", 8, 12, 256, "SHA256");

        public static readonly Crypter LoginEncryption = new Crypter("LOGIN_PASSPHRASE_PLACEHOLDER", "INIT_VECTOR_PLACEHOLDER", 8, 12, 256, "SHA256");

        public static readonly GenericAesCrypter ControlRoomEncryption = new GenericAesCrypter("CONTROL_ROOM_KEY_PLACEHOLDER", CipherMode.CBC, 128, 256, PaddingMode.PKCS7);

        public static readonly GenericAesCrypter ConnectionEncryption = new GenericAesCrypter(@"CONNECTION_KEY_PLACEHOLDER", CipherMode.CBC, 128, 256, PaddingMode.PKCS7);

        public static readonly AesShaEncryption MenuAgilityEncryption = new AesShaEncryption("MENU_KEY_PLACEHOLDER");

        #region Static-Encryption
        /// <summary>  
        /// In this a password is provide by the user. Rfc2898DeriveBytes class has been used for deriving a strong key form simple password.  
        /// The key is used for encrypting and decrypting the data. GetBytes method returns derived key.  
        /// </summary>  
        /// <param name="text">string to encrypt</param>  
        /// <param name="password">password for encryption</param>  
        /// <returns>encrypted string</returns>  
        public static string AesEncrypt(string text, string password)
        {
            byte[] plainText = Encoding.Unicode.GetBytes(text);
            using (Aes aesAlgo = Aes.Create())
            {
                Rfc2898DeriveBytes pdb = new Rfc2898DeriveBytes(password, new byte[] { 0x00, 0x00, 0x00, 0x00, 0x00, 0x00, 0x00, 0x00, 0x00, 0x00, 0x00, 0x00, 0x00 });
                aesAlgo.Key = pdb.GetBytes(32);
                aesAlgo.IV = pdb.GetBytes(16);
                using (MemoryStream encryptionStream = new MemoryStream())
                {
                    using (CryptoStream encrypt = new CryptoStream(encryptionStream, aesAlgo.CreateEncryptor(), CryptoStreamMode.Write))
                    {
                        encrypt.Write(plainText, 0, plainText.Length);
                        encrypt.Close();
                    }
                    text = Convert.ToBase64String(encryptionStream.ToArray());
                }
            }

            return text;
        }

        /// <summary>  
        /// This method is used to decrypt a string that has been previously encrypted.  
        /// Uses SymmetricAlgo for decrypting the data. Will use the derived key for decryption.  
        /// </summary>  
        /// <param name="text">string to decrypt</param>  
        /// <param name="password">password for decryption</param>  
        /// <returns>decrypted string</returns>  
        public static string AesDecrypt(string text, string password)
        {
            text = text.Replace(" ", "+"); // 43 to 32 fix 
            byte[] encBytes = Convert.FromBase64String(text);
            using (Aes aesAlgo = Aes.Create())
            {
                Rfc2898DeriveBytes pdb = new Rfc2898DeriveBytes(password, new byte[] { 0x00, 0x00, 0x00, 0x00, 0x00, 0x00, 0x00, 0x00, 0x00, 0x00, 0x00, 0x00, 0x00 });
                aesAlgo.Key = pdb.GetBytes(32);
                aesAlgo.IV = pdb.GetBytes(16);
                using (MemoryStream decryptionStream = new MemoryStream())
                {
                    using (CryptoStream decrypt = new CryptoStream(decryptionStream, aesAlgo.CreateDecryptor(), CryptoStreamMode.Write))
                    {
                        decrypt.Write(encBytes, 0, encBytes.Length);
                        decrypt.Close();
                    }
                    text = Encoding.Unicode.GetString(decryptionStream.ToArray());
                }
            }

            return text;
        }
        #endregion
    }
}
