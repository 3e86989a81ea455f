using System;
using System.IO;
using AgilityDataManagement;
using AgilityFramework.Utility;
using Xunit;

public class ProjectWorkspaceViewModelTests
{
    [Fact]
    public void Path_FallsBackToTheWorkspaceUnderDocuments_SavesIt_AndCreatesIt()
    {
        var home = Path.Combine(Path.GetTempPath(), Guid.NewGuid().ToString("N"));
        var oldHome = Environment.GetEnvironmentVariable("HOME");
        Environment.SetEnvironmentVariable("HOME", home);
        try
        {
            ConstantsUtility.DataManagement = new DataManagement(Path.Combine(home, "AgilityConfiguration.CFG"));
            var expected = Path.Combine(Environment.GetFolderPath(Environment.SpecialFolder.Personal), "QConverter");

            var viewModel = new ProjectWorkspaceViewModel { Path = Path.Combine(home, "missing") };

            Assert.Equal(expected, viewModel.Path);
            Assert.True(Directory.Exists(expected));
            Assert.Equal(expected, new DataManagement(ConstantsUtility.DataManagement.ConfigurationPath).AgilityConfiguration.StudioSettings.PathWorkSpace);
        }
        finally
        {
            Environment.SetEnvironmentVariable("HOME", oldHome);
        }
    }

    [Fact]
    public void ProjectName_AndFileName_FollowTheProjectRules()
    {
        var folder = Directory.CreateDirectory(Path.Combine(Path.GetTempPath(), Guid.NewGuid().ToString("N"))).FullName;
        var viewModel = new ProjectWorkspaceViewModel { Path = folder, ProjectName = "\\ \\Invoices.aes" };

        Assert.Equal("Invoices", viewModel.ProjectName);
        Assert.Equal(folder + "\\Invoices.aes", viewModel.FileName);
        Assert.False(viewModel.OpenProject);

        File.WriteAllText(viewModel.FileName, string.Empty);
        Assert.True(viewModel.OpenProject);
    }
}
