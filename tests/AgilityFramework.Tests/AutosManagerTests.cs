using System;
using System.Diagnostics;
using System.IO;
using System.Linq;
using System.Threading;
using System.Xml;
using AgilityDataManagement;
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
            Directory.CreateDirectory(folder + "Tool");
            var output = folder + "ran.txt";
            File.WriteAllText(folder + "Tool/Tool.jar", "#!/bin/sh\necho \"$@\" > " + output + "\n");
            Process.Start("chmod", "+x " + folder + "Tool/Tool.jar").WaitForExit();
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

            for (var i = 0; i < 50 && !File.Exists(output); i++) Thread.Sleep(100);
            Assert.Equal("first second", File.ReadAllText(output).Trim());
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
