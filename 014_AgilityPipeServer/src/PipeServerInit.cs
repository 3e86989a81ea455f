/*
 * Owns the login-status flag and the named-pipe server that exposes it; each start replaces any
 * running server with a new one whose handler reads this instance.
 */
using FuntionsPipeInterface;
using System;
using System.Threading.Tasks;

namespace AgilityPipeServer
{
    public class PipeServerInit
    {
        AgilityLog.Log _log;
        public bool _currentStatusLogin;

        public ServerPipe2<IFunctionLoginStudio> ServerPipe2;

        public PipeServerInit(AgilityLog.Log log)
        {
            _log = log;
        }

        public async Task StarPipeServer(object sender, string nameServer)
        {
            // The old server is stopped first so only one listener holds the pipe name.
            if (ServerPipe2 != null)
            {
                await ServerPipe2.StopListenAsync();
                ServerPipe2 = null;
            }

            // Passing this lets the handler read the live _currentStatusLogin.
            this.ServerPipe2 = new ServerPipe2<IFunctionLoginStudio>(nameServer, _log, new FunctionLoginStudio(_log,this));
            await ServerPipe2.StartListenAsync();
        }

    }
}
