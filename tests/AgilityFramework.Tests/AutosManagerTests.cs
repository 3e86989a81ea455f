using System;
using System.Collections.Generic;
using System.Diagnostics;
using System.IO;
using System.Linq;
using System.Reflection;
using System.Threading;
using System.Xml;
using AgilityDataManagement;
using AgilityDataManagement.Enums;
using AgilityDataManagement.Models.Machine;
using AgilityFramework.Automation;
using AgilityFramework.Utility;
using Xunit;

namespace AgilityFramework.Tests
{
    public class AutosManagerTests
    {
        private const string Menu =
            "<Menu><Group Group=\"3\" Cid=\"9\" Name=\"Tools\">" +
            "<Auto Name=\"Tool\" VersionShow=\"1.00.000\"><File>Tool.jar</File><Type>Hidden</Type></Auto>" +
            "<Auto Name=\"Site\" VersionShow=\"1.0\"><File>Site.url</File><Type>Component</Type><Url>http://127.0.0.1/Page</Url></Auto>" +
            "</Group></Menu>";

        [Fact]
        public void Catalogue_FromXmlMenu_AnswersQueriesAndRunsAutomation()
        {
            var folder = Path.Combine(Path.GetTempPath(), Guid.NewGuid().ToString("N")) + Path.DirectorySeparatorChar;
            var output = Script(folder + "Tool/Tool.jar", folder + "ran.txt", string.Empty);
            ConstantsUtility.DataManagement = new DataManagement(folder + "AgilityConfiguration.CFG");
            var connection = new AgilityConnection(null, new string[0], true);
            var menu = new XmlDocument();
            menu.LoadXml(Menu);

            var manager = new AutosManager(folder, connection);
            manager.InitializeFromXml(menu, connection, false);

            Assert.True(manager.ExistAuto("tool"));
            Assert.False(manager.ExistAuto("Missing"));
            Assert.Equal("9", manager.CompanyId);
            Assert.Equal(3, manager.GetAuto("Tool").Id);
            Assert.Equal("Tool", manager.GetAutosByType(AutosManager.TypeAuto.Hidden).Single().Name);
            Assert.Equal("http://127.0.0.1/Page", manager.GetAutosByType(AutosManager.TypeAuto.Url).Single().Url);

            manager.RunByName("Tool", connection, "test", true, string.Empty, "first second");

            Assert.Equal("first second", WaitFor(output));
        }

        [Fact]
        public void HashCheckedAutomation_WithTheFileListItsDownloadSaved_Runs()
        {
            var folder = Path.Combine(Path.GetTempPath(), Guid.NewGuid().ToString("N")) + Path.DirectorySeparatorChar;
            var output = Script(folder + "Checked/Checked.jar", folder + "ran.txt", string.Empty);
            ConstantsUtility.DataManagement = new DataManagement(folder + "AgilityConfiguration.CFG");
            var connection = new AgilityConnection(null, new string[0], true);
            var menu = new XmlDocument();
            menu.LoadXml("<Menu><Group Group=\"3\" Cid=\"9\" Name=\"Tools\"><Auto Name=\"Checked\"><File>Checked.jar</File>" +
                         "<Type>Hidden</Type><Version>0CC175B9</Version></Auto></Group></Menu>");
            typeof(AutosManager).GetMethod("SaveToConfigurationFile", BindingFlags.NonPublic | BindingFlags.Static)
                .Invoke(null, new object[] { "Checked.jar", "0CC175B9" });

            var manager = new AutosManager(folder, connection);
            manager.InitializeFromXml(menu, connection, false);
            manager.RunByName("Checked", connection, "test", true, string.Empty, "checked");

            Assert.Equal("checked", WaitFor(output));
        }

        [Fact]
        public void AutomationDescribedByItsFile_StartsWithTheLauncherItNames()
        {
            var folder = Path.Combine(Path.GetTempPath(), Guid.NewGuid().ToString("N")) + Path.DirectorySeparatorChar;
            Directory.CreateDirectory(folder + "Report");
            File.WriteAllText(folder + "Report/Report.dll", "<Auto><Filename>2.00.000</Filename><RunFile>v4300.exe</RunFile></Auto>");
            ConstantsUtility.DataManagement = new DataManagement(folder + "AgilityConfiguration.CFG");
            var connection = new AgilityConnection(null, new string[0], true);
            var menu = new XmlDocument();
            menu.LoadXml("<Menu><Group Group=\"3\" Cid=\"9\" Name=\"Tools\"><Auto Name=\"Report\" VersionShow=\"2.00.000\">" +
                         "<File>Report.dll</File><Type>Hidden</Type></Auto></Group></Menu>");

            var manager = new AutosManager(folder, connection);
            manager.InitializeFromXml(menu, connection, false);
            var output = Script(ConstantsUtility.BaseAutosFolder + "v4300.exe/chromedriver.exe", folder + "ran.txt", string.Empty);
            manager.RunByName("Report", connection, "test", true, string.Empty, "first");

            Assert.Equal(folder + "Report/Report.dll first", WaitFor(output));
        }

        private static string Script(string path, string output, string text)
        {
            Directory.CreateDirectory(Path.GetDirectoryName(path));
            File.WriteAllText(path, "#!/bin/sh\necho " + text + "\"$@\" > " + output + "\n");
            Process.Start("chmod", "+x " + path).WaitForExit();
            return output;
        }

        private static string WaitFor(string output)
        {
            for (var i = 0; i < 50 && !File.Exists(output); i++) Thread.Sleep(100);
            return File.ReadAllText(output).Trim();
        }

        [Fact]
        public void Catalogue_FromMachineConfiguration_RunsByNameWithItsArguments()
        {
            var folder = Path.Combine(Path.GetTempPath(), Guid.NewGuid().ToString("N")) + Path.DirectorySeparatorChar;
            var output = folder + "ran.txt";
            var names = new[] { "Invoices", "Payroll" };
            foreach (var name in names) Script(folder + name + "/" + name + ".jar", output, name + " ");
            ConstantsUtility.DataManagement = new DataManagement(folder + "AgilityConfiguration.CFG");
            var connection = new AgilityConnection(null, new string[0], true);
            var machine = new Machine { Groups = new List<Group> { new Group { Id = 3, CompanyId = 9, Name = "Office",
                Automations = names.Select(n => new AgilityDataManagement.Models.Machine.Automation { Name = n, FileName = n + ".jar", Version = "1.00.000", AutomationType = AutomationType.Hidden }).ToList() }, new Group { Name = "Empty" } } };

            var manager = new AutosManager(folder, connection);
            manager.InitializeFromMachine(machine, connection);

            Assert.False(manager.RunIfExists("Sales", connection, "test", string.Empty));
            Assert.True(manager.RunIfExists("Payroll", connection, "test", " \"3\" \"Ana B\""));
            Assert.Equal("Payroll 3 Ana B", WaitFor(output));
        }

        [Fact]
        public void Components_StartTheMonitorWithItsLevelsAsArgs()
        {
            var folder = Path.Combine(Path.GetTempPath(), Guid.NewGuid().ToString("N")) + Path.DirectorySeparatorChar;
            var output = Script(ConstantsUtility.AgilityMonitorFolder + ConstantsUtility.AgilityMonitorName + ".exe", ConstantsUtility.AgilityMonitorFolder + "ran.txt", string.Empty);
            ConstantsUtility.DataManagement = new DataManagement(folder + "AgilityConfiguration.CFG");
            ConstantsUtility.DataManagement.AgilityConfiguration.MenuSettings.UseMonitor = true;
            var connection = new AgilityConnection(null, new string[0], true);
            var manager = new AutosManager(folder, connection);
            manager.InitializeFromMachine(new Machine(), connection);

            try
            {
                manager.StartComponents();
                Assert.Equal("--args 70;90;75;90", WaitFor(output));
            }
            finally
            {
                Directory.Delete(ConstantsUtility.AgilityMonitorFolder, true);
            }
        }

        [Fact]
        public void Catalogue_FromMachineAutomations_KnowsTheirNames()
        {
            var automations = new[] { "Invoices", "Payroll" }
                .Select(name => new AgilityDataManagement.Models.Machine.Automation { Name = name }).ToList();

            var manager = new AutosManager(string.Empty, automations, new AgilityConnection(null, new string[0], true));

            Assert.True(manager.ExistAuto("payroll"));
            Assert.True(manager.ExistAuto(ConstantsUtility.AgilityMonitorName));
            Assert.False(manager.ExistAuto("Sales"));
        }
    }
}
