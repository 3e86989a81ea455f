using System;
using System.Security.Cryptography;
using AgilityTransversal.Cryptograpy;
using Xunit;

public class CrypterTests
{
    public static TheoryData<ICryptography> Crypters => new TheoryData<ICryptography>
    {
        ServiceEncryption.InternalEncryption,
        ServiceEncryption.ControlRoomEncryption,
        ServiceEncryption.MenuAgilityEncryption,
    };

    [Theory]
    [MemberData(nameof(Crypters))]
    public void RoundTripsWithOwnAndPerCallKeyAndRefusesWrongKey(ICryptography crypter)
    {
        const string text = "user;pässword|42";
        string cipher = crypter.Encrypt(text);
        Assert.NotEqual(text, cipher);
        Assert.Equal(text, crypter.Decrypt(cipher));
        Assert.Equal(text, crypter.Decrypt(crypter.Encrypt(text, "day-key"), "day-key"));

        string wrong;
        try { wrong = crypter.Decrypt(cipher, "other-key"); }
        catch (CryptographicException) { wrong = null; }
        Assert.NotEqual(text, wrong);
    }

    [Fact]
    public void MenuAgilityEncryption_SameTextAndKey_GiveTheSameCipherText()
    {
        string cipher = ServiceEncryption.MenuAgilityEncryption.Encrypt("1", "day-key");
        Assert.Equal(cipher, ServiceEncryption.MenuAgilityEncryption.Encrypt("1", "day-key"));
        Assert.Equal("1", ServiceEncryption.MenuAgilityEncryption.Decrypt(cipher, "day-key"));

        string wrong;
        try { wrong = ServiceEncryption.MenuAgilityEncryption.Decrypt(cipher, "other-key"); }
        catch (CryptographicException) { wrong = null; }
        Assert.NotEqual("1", wrong);
    }
}
