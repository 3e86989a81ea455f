// Stand-in for the PipeMethodCalls library: the client side, which sends a call of an interface method
// and waits for its result.
using System;
using System.IO.Pipes;
using System.Linq;
using System.Linq.Expressions;
using System.Threading;
using System.Threading.Tasks;
using Newtonsoft.Json.Linq;

namespace PipeMethodCalls
{
    public class PipeClient<TRequesting> : IDisposable
        where TRequesting : class
    {
        private readonly IPipeSerializer _serializer;
        private readonly NamedPipeClientStream _pipe;
        private bool _disposed;

        public PipeClient(IPipeSerializer serializer, string pipeName)
        {
            _serializer = serializer;
            _pipe = new NamedPipeClientStream(".", pipeName, PipeDirection.InOut, PipeOptions.Asynchronous);
        }

        /// <param name="timeout">Milliseconds to wait for the server.</param>
        public Task ConnectAsync(int timeout)
        {
            return Task.Run(() => _pipe.Connect(timeout));
        }

        public async Task<TResult> InvokeAsync<TResult>(Expression<Func<TRequesting, TResult>> expression,
            CancellationToken cancellationToken = default(CancellationToken))
        {
            var call = (MethodCallExpression)expression.Body;
            var request = new PipeRequest
            {
                MethodName = call.Method.Name,
                Parameters = call.Arguments.Select(a => Expression.Lambda(a).Compile().DynamicInvoke()).ToArray()
            };

            await PipeFraming.WriteAsync(_pipe, _serializer.Serialize(request), cancellationToken);
            var message = await PipeFraming.ReadAsync(_pipe, cancellationToken)
                          ?? throw new System.IO.IOException("The pipe was closed before the answer came.");

            var response = (PipeResponse)_serializer.Deserialize(message, typeof(PipeResponse));
            if (!response.Succeeded) throw new InvalidOperationException(response.Error);

            return response.Data == null ? default(TResult) : JToken.FromObject(response.Data).ToObject<TResult>();
        }

        /// <summary>
        /// Completes when the server has closed its end, or at once once this client is disposed.
        /// </summary>
        public async Task WaitForRemotePipeCloseAsync(CancellationToken cancellationToken = default(CancellationToken))
        {
            var buffer = new byte[1];
            while (!_disposed && await _pipe.ReadAsync(buffer, 0, 1, cancellationToken) > 0)
            {
            }
        }

        public void Dispose()
        {
            _disposed = true;
            _pipe.Dispose();
        }
    }
}
