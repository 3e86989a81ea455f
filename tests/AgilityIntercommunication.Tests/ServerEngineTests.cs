using System;
using System.Collections.Generic;
using System.Diagnostics;
using System.IO;
using System.Net;
using System.Net.Sockets;
using System.Text;
using System.Threading;
using System.Threading.Tasks;
using AgilityDataManagement.Models.MenuAgility;
using AgilityFramework;
using AgilityFramework.Automation;
using AgilityFramework.EventArgs;
using AgilityFramework.PipeManager;
using AgilityFramework.Utility;
using AgilityIntercommunication.Application;
using AgilityLog;
using FuntionsPipeInterface;
using NDde.Client;
using Newtonsoft.Json;
using PipeMethodCalls;
using PipeMethodCalls.NetJson;
using Xunit;
using static AgilityTransversal.Cryptograpy.ServiceEncryption;

namespace AgilityIntercommunication.Tests
{
    /// <summary>
    /// The engine as the hidden window starts it: connection to a machine-configuration server on 127.0.0.1,
    /// AutosManager from its automations, then the DDE server, the named pipe and the function pipe.
    /// </summary>
    public class ServerEngineTests : IDisposable
    {
        private readonly HttpListener configurationServer = new HttpListener();
        private readonly string liveInstance = Path.Combine(Path.GetTempPath(), "intercom-live-" + Guid.NewGuid());
        private readonly string deadInstance = Path.Combine(Path.GetTempPath(), "intercom-dead-" + Guid.NewGuid());
        private readonly ServerEngine engine;
        private bool stopped;

        public ServerEngineTests()
        {
            // A name of this test, so that no other program's pipe answers in its place, nor one that an earlier
            // test's server opened again while its engine was being stopped.
            PipeServerName.ServerMenuAgility = "Agility.MenuAgility.Test" + Guid.NewGuid().ToString("N");

            var port = FreePort();
            configurationServer.Prefixes.Add($"http://127.0.0.1:{port}/");
            configurationServer.Start();
            Task.Run(AnswerMachineConfiguration);

            var connection = new AgilityConnection(null, new[] { $"http://127.0.0.1:{port}/" }, false);
            Assert.True(connection.GetMachineConfiguration());

            Directory.CreateDirectory(liveInstance);
            Directory.CreateDirectory(deadInstance);
            connection.AgilityDataManagement.AgilityConfiguration.MenuSettings = new MenuSettings
            {
                InstancesDictionary = new Dictionary<string, int> { { liveInstance, Process.GetCurrentProcess().Id }, { deadInstance, int.MaxValue } }
            };

            engine = new ServerEngine(new Log(Log.AgilityApplication.AgilityIntercommunication, false, AppDomain.CurrentDomain.BaseDirectory),
                new AutosManager(string.Empty, connection.AgilityDataManagement.AgilityConfiguration.MachineSettings.GetAllAutomations(), connection),
                string.Empty, connection);
            engine.StartEngine();
        }

        public void Dispose()
        {
            if (!stopped) engine.StopEngine();
            configurationServer.Stop();
        }

        private static int FreePort()
        {
            var listener = new TcpListener(IPAddress.Loopback, 0);
            listener.Start();
            var port = ((IPEndPoint)listener.LocalEndpoint).Port;
            listener.Stop();
            return port;
        }

        /// <summary>The server's answer holds one automation and no licence.</summary>
        private void AnswerMachineConfiguration()
        {
            while (configurationServer.IsListening)
            {
                try
                {
                    var context = configurationServer.GetContext();
                    var body = Encoding.UTF8.GetBytes(@"{""machine_id"":7,""success"":false,""groups"":[{""gid"":1,""name"":""G"",""auto"":[{""auto_id"":3,""name"":""Robot1""}]}]}");
                    context.Response.OutputStream.Write(body, 0, body.Length);
                    context.Response.Close();
                }
                catch (Exception)
                {
                    return;
                }
            }
        }

        private static string Pipe(params string[] pairs)
        {
            // The server closes and reopens the pipe after each answer; under Mono a client that comes
            // in between is dropped, so each request waits for the reopening.
            Thread.Sleep(200);
            var client = new PipeClient();
            for (var i = 0; i < pairs.Length; i += 2) client.Args.Add(pairs[i], pairs[i + 1]);
            Assert.True(client.Send(PipeServerName.ServerMenuAgility, 5000));
            return client.GetResponseServer();
        }

        private string ReadAction()
        {
            var file = string.Format(ConstantsUtility.IntercommunicationActionPath, liveInstance);
            for (var i = 0; i < 50 && !File.Exists(file); i++) Thread.Sleep(100);
            var text = MenuAgilityEncryption.Decrypt(File.ReadAllText(file), "");
            File.Delete(file);
            return text;
        }

        [Fact]
        public void StopEngineClosesThePipeAndTheDdeService()
        {
            Assert.Equal("False", Pipe("Action", "get", "Topic", "AGT_ISTRAINING"));
            engine.StopEngine();
            stopped = true;

            Assert.False(new PipeClient().Send(PipeServerName.ServerMenuAgility, 500));
            Assert.Throws<InvalidOperationException>(() => new DdeClient("AGT_DDE_Service", "AGT_LICENCE").Connect());
        }

        [Fact]
        public void PipeGetAnswersFromTheMachineConfiguration()
        {
            Assert.Equal("False", Pipe("Action", "GET", "Topic", "agt_licence"));
            Assert.Equal("True", Pipe("Action", "get", "Topic", "AGT_AUTOEXIST", "Automation", "robot1"));
            Assert.Equal("False", Pipe("Action", "get", "Topic", "AGT_AUTOEXIST", "Automation", "Robot2"));
            Assert.Equal("-NODATA-", Pipe("Action", "get", "Topic", "AGT_GETVALUE", "Key", "missing"));
            Assert.Equal("", Pipe("Action", "get", "Topic", "AGT_GETCREDENTIALS"));
            Assert.Equal("ERROR", Pipe("Action", "get", "Topic", "AGT_UNKNOWN"));
        }

        [Fact]
        public void PipeSetValueIsReadBackAndSavedEncryptedInSharedIni()
        {
            Assert.Equal("OK", Pipe("Action", "set", "Topic", "AGT_SETVALUE", "Key", "agt_var_city", "Value", "Lima"));
            Assert.Equal("OK", Pipe("Action", "set", "Topic", "AGT_SETVALUE", "Key", "agt_var_city", "Value", "Quito"));
            Assert.Equal("Quito", Pipe("Action", "get", "Topic", "AGT_GETVALUE", "Key", "agt_var_city"));

            var lines = File.ReadAllLines(ConstantsUtility.BaseDirectoryLocation + "data\\shared.ini");
            Assert.Equal("[SHARED]", lines[0]);
            var line = Array.Find(lines, l => l.StartsWith("agt_var_city="));
            Assert.Equal("Quito", AesDecrypt(line.Substring("agt_var_city=".Length), "<PASSWORD_SALT>" + ConstantsUtility.MachineName));
        }

        [Fact]
        public void PipeExecuteWritesAnEncryptedActionFileForEachLiveInstance()
        {
            Assert.Equal("OK", Pipe("Action", "Execute", "Topic", "AGT_OPENAUTO", "Automation", "Robot1", "Arg0", "a", "Arg1", "b"));
            var action = JsonConvert.DeserializeObject<ActionEventArgs>(ReadAction());
            Assert.Equal(AgilityActions.ExecuteAutomation, action.Action);
            Assert.Equal("Robot1", action.Name);
            Assert.Equal(" a b", action.Args);
            Assert.False(File.Exists(string.Format(ConstantsUtility.IntercommunicationActionPath, deadInstance)));

            Assert.Equal("OK", Pipe("Action", "Execute", "Topic", "AGT_SENDNOTIFICATION", "Args", "Ram;Danger;95"));
            action = JsonConvert.DeserializeObject<ActionEventArgs>(ReadAction());
            Assert.Equal(AgilityActions.SendNotification, action.Action);
            Assert.Equal("Ram;Danger;95", action.Command);

            Assert.Equal("OK", Pipe("Action", "Execute", "Topic", "AGT_UPDATEALLAUTOS"));
            Assert.Equal(AgilityActions.RefreshAutomationsList, JsonConvert.DeserializeObject<ActionEventArgs>(ReadAction()).Action);

            Assert.Equal("OK", Pipe("Action", "Execute", "Topic", "AGT_VERIFY"));
            Assert.Equal("ERROR", Pipe("Action", "Execute", "Topic", "agt_verify"));
        }

        [Fact]
        public void DdeExecuteStoresOrRunsAndRequestAnswers()
        {
            using (var client = new DdeClient("AGT_DDE_Service", "AGT_OPENAUTO"))
            {
                client.Connect();
                client.Execute(@"{""auto"":""agt_var_color"",""args"":{""item0"":""red""}}", 1000);
                Assert.Equal("red", Pipe("Action", "get", "Topic", "AGT_GETVALUE", "Key", "agt_var_color"));

                client.Execute(@"{""auto"":""Robot1"",""args"":{""item0"":""say \""hi\"""",""item1"":""x""}}", 1000);
                var action = JsonConvert.DeserializeObject<ActionEventArgs>(ReadAction());
                Assert.Equal(AgilityActions.ExecuteAutomation, action.Action);
                Assert.Equal(" \"say \\\"hi\\\"\" \"x\"", action.Args);

                Assert.Equal("True\0", Encoding.Unicode.GetString(client.Request("AGT_AUTOEXIST Robot1", 1, 1000)));
                Assert.Equal("False\0", Encoding.Unicode.GetString(client.Request("AGT_LICENSE", 1, 1000)));
            }

            using (var client = new DdeClient("AGT_DDE_Service", "MY_TOPIC"))
            {
                client.Connect();
                Assert.Equal("-NODATA-\0", Encoding.Unicode.GetString(client.Request("anything", 1, 1000)));
                client.Execute("stored text", 1000);
                Assert.Equal("stored text\0", Encoding.Unicode.GetString(client.Request("anything", 1, 1000)));
            }
        }

        [Fact]
        public async Task FunctionPipeAnswersTheLicenceCheck()
        {
            var client = new PipeClient<IFunctionPipeServer>(new NetJsonPipeSerializer(), PipeServerName.ServerMenuAgility + ".MessageServer");
            await client.ConnectAsync(10000);
            Assert.False(await client.InvokeAsync(t => t.GetLicense()));
            Assert.True(await client.InvokeAsync(t => t.GetAutoExist("Robot1")));
            Assert.False(await client.InvokeAsync(t => t.GetAutoExist("Robot2")));
            client.Dispose();
        }
    }
}
