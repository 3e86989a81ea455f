using System;
using System.Collections.Generic;
using AgilityFramework.PipeManager;
using Newtonsoft.Json;
using Xunit;

namespace AgilityFramework.Tests
{
    public class PipeMessagingTests
    {
        private class EchoStep : PipeProcessStep
        {
            public override void ExecuteProcess(Dictionary<string, string> Args)
            {
                if (!Args.ContainsKey("Text"))
                {
                    Log = "Text is missing";
                    return;
                }

                DataResponse = Args["Text"].ToUpper();
                IsSuccess = true;
            }
        }

        private static string Exchange(string pipeName, Dictionary<string, string> args)
        {
            var client = new PipeClient();
            foreach (var arg in args) client.Args.Add(arg.Key, arg.Value);
            Assert.True(client.Send(pipeName, 5000));
            var response = client.GetResponseServer();
            // Under Mono a client that connects before the server has closed the answered pipe is reset.
            System.Threading.Thread.Sleep(300);
            return response;
        }

        [Fact]
        public void PipeServer_AnswersEachClientWithTheExactReplyAndListensAgain()
        {
            var pipeName = "Agility.Test." + Guid.NewGuid().ToString("N");
            using (var server = new PipeServer(pipeName))
            {
                server.PipeAction += args => server.Response("Hello " + (args["Name"] == "Long" ? new string('a', 10000) : args["Name"]));
                server.Listen();

                Assert.Equal("Hello Ana", Exchange(pipeName, new Dictionary<string, string> { { "Name", "Ana" } }));
                Assert.Equal("Hello Bo", Exchange(pipeName, new Dictionary<string, string> { { "Name", "Bo" } }));
                Assert.Equal("Hello " + new string('a', 10000), Exchange(pipeName, new Dictionary<string, string> { { "Name", "Long" } }));
            }
        }

        [Fact]
        public void PipeProcessStep_RunForARequest_GivesSuccessDataAndLog()
        {
            var pipeName = "Agility.Test." + Guid.NewGuid().ToString("N");
            using (var server = new PipeServer(pipeName))
            {
                server.PipeAction += args =>
                {
                    var step = new EchoStep();
                    step.ExecuteProcess(args);
                    server.Response(JsonConvert.SerializeObject(new Dictionary<string, string>
                    {
                        { "IsSucceed", step.IsSuccess.ToString() }, { "Response", step.DataResponse }, { "Log", step.Log }
                    }));
                };
                server.Listen();

                var good = JsonConvert.DeserializeObject<Dictionary<string, string>>(
                    Exchange(pipeName, new Dictionary<string, string> { { "Text", "abc" } }));
                var bad = JsonConvert.DeserializeObject<Dictionary<string, string>>(
                    Exchange(pipeName, new Dictionary<string, string> { { "Other", "abc" } }));

                Assert.Equal(new[] { "True", "ABC", "" }, new[] { good["IsSucceed"], good["Response"], good["Log"] });
                Assert.Equal(new[] { "False", "", "Text is missing" }, new[] { bad["IsSucceed"], bad["Response"], bad["Log"] });
            }
        }
    }
}
