using System.IO;
using AgilityRecorderComponents.Playback;
using Xunit;

public class PlayerTests
{
    [Fact]
    public void AutomationFileGivesItsProjectProperties()
    {
        var path = Path.GetTempFileName();
        File.WriteAllText(path, "<Automation><Nodes /><ProjectProperties><AgilityRunWindowsTitle>Run</AgilityRunWindowsTitle>" +
            "<AgilityRunStartupLocation><X>10</X><Y>20</Y></AgilityRunStartupLocation>" +
            "<AgilityRunAutoExecute>false</AgilityRunAutoExecute><AgilityRunWindowsState>Maximized</AgilityRunWindowsState>" +
            "</ProjectProperties></Automation>");

        var properties = SequenceFile.Read(path).ProjectProperties;

        Assert.Equal("Run", properties.AgilityRunWindowsTitle);
        Assert.Equal(10, properties.AgilityRunStartupLocation.X);
        Assert.Equal(20, properties.AgilityRunStartupLocation.Y);
        Assert.False(properties.AgilityRunAutoExecute);
        Assert.Equal("Maximized", properties.AgilityRunWindowsState);
        Assert.Equal(500, properties.AgilityRunWindowWidth);

        File.WriteAllText(path, "<Automation />");
        Assert.Null(SequenceFile.Read(path).ProjectProperties);
        File.Delete(path);
    }
}
