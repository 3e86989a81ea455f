using System;
using System.IO;
using System.Linq;
using AgilityLog;
using Xunit;

public class LogTests
{
    [Fact]
    public void EntryLandsInLastLogNameInTheViewerLineForm()
    {
        string folder = Path.Combine(Path.GetTempPath(), Guid.NewGuid().ToString("N"));
        var log = new Log(Log.AgilityApplication.AgilityLogViewer, false, folder, "");
        log.LogError("Source", "Title", "first line" + Environment.NewLine + "second line");
        Log.LogEvent(SourceMethod: "Static", Title: "T", Message: "warned", Log.LogSeverity.Warning);

        Assert.StartsWith(folder, log.LastLogName);
        string[] lines = File.ReadAllLines(log.LastLogName);
        Assert.Equal(3, lines.Length);

        // The 009 viewer: "[" opens an entry, the first token is the date, the 5th token before "]" the level.
        string[] head = lines[0].Split(']')[0].Split(' ');
        Assert.Equal(DateTime.Now.ToString("yyyy-MM-dd"), head[0].Substring(1));
        Assert.Equal("Error", head[4]);
        Assert.Contains("first line", lines[0].Split(']')[1]);
        Assert.False(lines[1].StartsWith("["));
        Assert.Equal("Warning", lines[2].Split(']')[0].Split(' ')[4]);
        Directory.Delete(folder, true);
    }
}
