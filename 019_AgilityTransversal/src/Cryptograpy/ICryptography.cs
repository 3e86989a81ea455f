/*
 * Declares string encrypt and decrypt operations, each accepting an optional password.
 */
namespace AgilityTransversal.Cryptograpy
{
    public interface ICryptography
    {
        string Encrypt(string plainText, string password = "");

        string Decrypt(string cipherText, string password = "");
    }
}
