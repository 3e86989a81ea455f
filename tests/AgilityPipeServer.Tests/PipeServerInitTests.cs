using System;
using System.Diagnostics;
using System.Threading.Tasks;
using System.Reflection;
using AgilityFramework.PipeManager;
using AgilityLog;
using AgilityLogin;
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
            // The server builds a new pipe after each client; under Mono a client that comes in between
            // is dropped, so each call waits for the new pipe.
            await Task.Delay(300);
            var client = new PipeClient<IFunctionLoginStudio>(new NetJsonPipeSerializer(), pipeName);
            await client.ConnectAsync(10000);
            var status = await client.InvokeAsync(x => x.GetStatusLogin());
            client.Dispose();
            return status;
        }

        [Fact]
        public async Task LoginPipeAnswersTheCurrentLoginStatusAcrossRestarts()
        {
            var pipeName = "Agility.Login.Status.Test" + Process.GetCurrentProcess().Id;
            var init = new PipeServerInit(new Log(Log.AgilityApplication.AgilityIntercommunication, false, AppDomain.CurrentDomain.BaseDirectory));
            var serving = init.StarPipeServer(this, pipeName);
            Assert.False(await AskStatusLogin(pipeName));

            init._currentStatusLogin = true;
            Assert.True(await AskStatusLogin(pipeName));

            var restarted = init.StarPipeServer(this, pipeName);
            Assert.True(await AskStatusLogin(pipeName));
            await init.ServerPipe2.StopListenAsync();
        }
    
        [Fact]
        public async Task StudioLoginServesTheLoginStatusTheAuthenticationTells()
        {
            PipeServerName.ServerAgilityStudioLogin = "Agility.Studio.Login.Test" + Process.GetCurrentProcess().Id;
            var room = new AuthControlRoom();
            var status = (AuthControlRoom.ControlStatusLogin)typeof(AuthControlRoom).GetField("StatusLogin", BindingFlags.NonPublic | BindingFlags.Instance).GetValue(room);
            status("login");
            typeof(AuthControlRoom).GetMethod("StartListeningLoginPipe", BindingFlags.NonPublic | BindingFlags.Instance).Invoke(room, null);

            var pipeName = PipeServerName.ServerAgilityStudioLogin + ".MessageServer";
            Assert.True(await AskStatusLogin(pipeName));
            status(AgilityLogin.Properties.EnumResources.Logout);
            Assert.False(await AskStatusLogin(pipeName));
        }
    }
}
