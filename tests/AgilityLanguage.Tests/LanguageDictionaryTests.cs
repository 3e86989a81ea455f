using System;
using System.IO;
using System.Linq;
using System.Xml.Linq;
using Xunit;

public class LanguageDictionaryTests
{
    private static readonly XNamespace Xaml = "http://schemas.microsoft.com/winfx/2006/xaml";

    private static string[] Keys(string file) =>
        XDocument.Load(file).Root.Elements().Select(e => (string)e.Attribute(Xaml + "Key")).OrderBy(k => k).ToArray();

    // LanguageManager.GetString answers "" for a key that the dictionary of the current language lacks, so each
    // dictionary name loaded for En is there for Es with the same keys.
    [Fact]
    public void EveryDictionaryHoldsTheSameKeysInEnAndEs()
    {
        var languages = Path.Combine(AppDomain.CurrentDomain.BaseDirectory, "Languages");
        var english = Directory.GetFiles(Path.Combine(languages, "en"), "*.xaml");

        Assert.Contains(english, f => Path.GetFileName(f) == "Common.xaml");
        foreach (var file in english)
            Assert.Equal(Keys(file), Keys(Path.Combine(languages, "es", Path.GetFileName(file))));
        Assert.Equal(english.Length, Directory.GetFiles(Path.Combine(languages, "es"), "*.xaml").Length);
    }
}
