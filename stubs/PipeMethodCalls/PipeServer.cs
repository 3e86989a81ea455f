// Stand-in for the PipeMethodCalls library: the server side, which runs the calls a client sends on the
// handler built by the factory.
using System;
using System.IO.Pipes;
using System.Linq;
using System.Reflection;
using System.Threading;
using System.Threading.Tasks;
using Newtonsoft.Json.Linq;

namespace PipeMethodCalls
{
    public class PipeServer<THandling> : IDisposable
        where THandling : class
    {
        private readonly IPipeSerializer _serializer;
        private readonly NamedPipeServerStream _pipe;
        private readonly Func<THandling> _handlerFactoryFunc;
        private Task _serving = Task.CompletedTask;

        public PipeServer(IPipeSerializer serializer, NamedPipeServerStream rawPipeStream, Func<THandling> handlerFactoryFunc)
        {
            _serializer = serializer;
            _pipe = rawPipeStream;
            _handlerFactoryFunc = handlerFactoryFunc;
        }

        /// <summary>
        /// Waits for a client, then serves its calls until it closes the pipe.
        /// </summary>
        public async Task WaitForConnectionAsync(CancellationToken cancellationToken = default(CancellationToken))
        {
            await _pipe.WaitForConnectionAsync(cancellationToken);
            _serving = Task.Run(() => ServeAsync(cancellationToken));
        }

        public async Task WaitForRemotePipeCloseAsync(CancellationToken cancellationToken = default(CancellationToken))
        {
            var cancelled = new TaskCompletionSource<bool>();
            using (cancellationToken.Register(() => cancelled.TrySetResult(true)))
            {
                await Task.WhenAny(_serving, cancelled.Task);
            }
        }

        private async Task ServeAsync(CancellationToken cancellationToken)
        {
            while (!cancellationToken.IsCancellationRequested)
            {
                var message = await PipeFraming.ReadAsync(_pipe, cancellationToken);
                if (message == null) return;

                var request = (PipeRequest)_serializer.Deserialize(message, typeof(PipeRequest));
                var response = Invoke(request);
                await PipeFraming.WriteAsync(_pipe, _serializer.Serialize(response), cancellationToken);
            }
        }

        private PipeResponse Invoke(PipeRequest request)
        {
            try
            {
                var method = typeof(THandling).GetMethod(request.MethodName)
                             ?? throw new MissingMethodException(typeof(THandling).Name, request.MethodName);
                var parameters = method.GetParameters();
                var arguments = parameters
                    .Select((p, i) => request.Parameters[i] == null ? null : JToken.FromObject(request.Parameters[i]).ToObject(p.ParameterType))
                    .ToArray();

                return new PipeResponse { Succeeded = true, Data = method.Invoke(_handlerFactoryFunc(), arguments) };
            }
            catch (Exception e)
            {
                return new PipeResponse { Succeeded = false, Error = (e is TargetInvocationException ? e.InnerException : e).Message };
            }
        }

        public void Dispose()
        {
            _pipe.Dispose();
        }
    }
}
