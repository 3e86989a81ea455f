using System;
using System.Collections.Generic;
using AgilityFramework.PipeManager;
using Xunit;

namespace AgilityUpdater.Tests
{
    // UpdateChecker and UpdateInstaller hold the WPF MainWindow in a field, so Mono (no PresentationFramework)
    // cannot load them; AppUpdater.ResetAgility runs without it.
    public class UpdaterTests
    {
        [Fact]
        public void ResetAgility_TellsTheMenuPreferencesClose()
        {
            PipeServerName.ServerMenuAgility = "Agility.Test.Menu." + Guid.NewGuid().ToString("N");
            Dictionary<string, string> received = null;
            using (var server = new PipeServer(PipeServerName.ServerMenuAgility))
            {
                server.PipeAction += args =>
                {
                    received = args;
                    server.Response("OK");
                };
                server.Listen();

                new AppUpdater().ResetAgility();
            }

            Assert.Equal("AgilityMenu", received[PipeArguments.ApplicationNameValue]);
            Assert.Equal("preferencesclose", received[PipeArguments.ActionValue]);
        }
    }
}
