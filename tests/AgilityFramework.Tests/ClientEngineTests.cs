using System;
using System.IO;
using System.Threading;
using AgilityFramework.EventArgs;
using AgilityFramework.Intecommunication;
using Newtonsoft.Json;
using Xunit;
using static AgilityTransversal.Cryptograpy.ServiceEncryption;

namespace AgilityFramework.Tests
{
    public class ClientEngineTests
    {
        [Fact]
        public void DroppedActionFile_RaisesTheActionAndIsDeleted()
        {
            var folder = Path.Combine(Path.GetTempPath(), Guid.NewGuid().ToString("N"));
            Directory.CreateDirectory(folder);
            var actionFile = Path.Combine(folder, "Agility.action");
            var received = new ManualResetEventSlim();
            ActionEventArgs action = null;
            var engine = new ClientEngine(actionFile);
            engine.OnActionReceived += (sender, e) => { action = e; received.Set(); };
            engine.Listen();

            var json = JsonConvert.SerializeObject(new ActionEventArgs(AgilityActions.ExecuteAutomation)
                { Command = "AGT_OPENAUTO", Name = "Invoices", Args = " \"2024\"" });
            File.WriteAllText(actionFile, MenuAgilityEncryption.Encrypt(json, string.Empty));

            Assert.True(received.Wait(10000));
            engine.Stop();
            Assert.Equal(AgilityActions.ExecuteAutomation, action.Action);
            Assert.Equal(new[] { "AGT_OPENAUTO", "Invoices", " \"2024\"" }, new[] { action.Command, action.Name, action.Args });
            for (var i = 0; i < 20 && File.Exists(actionFile); i++) Thread.Sleep(100);
            Assert.False(File.Exists(actionFile));
        }
    }
}
