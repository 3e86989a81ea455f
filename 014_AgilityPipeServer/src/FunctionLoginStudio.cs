/*
 * Answers a pipe client's login-status query by reading the status flag held on the PipeServerInit
 * that created it, tracing each read.
 */
using FuntionsPipeInterface;

namespace AgilityPipeServer
{
    public class FunctionLoginStudio : IFunctionLoginStudio
    {
        private readonly AgilityLog.Log _log;
        PipeServerInit _pipeServer;
        public FunctionLoginStudio(AgilityLog.Log log, PipeServerInit pipeServer)
        {
            _log = log;
            this._pipeServer = pipeServer;
        }

        /// <summary>
        /// The flag is read at call time, so clients see its current value.
        /// </summary>
        public  bool GetStatusLogin()
        {
            _log.LogTrace($"GetStatusLogin, Current Status: {this._pipeServer._currentStatusLogin}", "Validate status login Agility Studio", "");
            return _pipeServer._currentStatusLogin;
        }
    }
}
