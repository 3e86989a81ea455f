using System;
using System.Diagnostics;
using System.Threading.Tasks;
using AgilityLog;
using FuntionsPipeInterface;
using PipeMethodCalls;
using PipeMethodCalls.NetJson;
using Xunit;

namespace AgilityPipeServer.Tests
{
    public class PipeServerInitTests
    {
        private static async Task<bool> AskStatusLogin(string pipeName)
        {
            var client = new PipeClient<IFunctionLoginStudio>(new NetJsonPipeSerializer(), pipeName);
            await client.ConnectAsync(10000);
            var status = await client.InvokeAsync(x => x.GetStatusLogin());
            client.Dispose();
            return status;
        }

        [Fact]
        public async Task LoginPipeAnswersTheCurrentLoginStatusAcrossRestarts()
        {
            var pipeName = "Agility.Studio.Login.Test" + Process.GetCurrentProcess().Id;
            var init = new PipeServerInit(new Log(Log.AgilityApplication.AgilityIntercommunication, false, AppDomain.CurrentDomain.BaseDirectory));
            var serving = init.StarPipeServer(this, pipeName);
            Assert.False(await AskStatusLogin(pipeName));

            init._currentStatusLogin = true;
            Assert.True(await AskStatusLogin(pipeName));

            var restarted = init.StarPipeServer(this, pipeName);
            Assert.True(await AskStatusLogin(pipeName));
            await init.ServerPipe2.StopListenAsync();
        }
    }
}
