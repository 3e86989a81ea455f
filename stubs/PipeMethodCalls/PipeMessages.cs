// Stand-in for the PipeMethodCalls library: the messages of a method call over a named pipe and their
// framing (4-byte length, then the serialized message).
using System;
using System.IO;
using System.Threading;
using System.Threading.Tasks;

namespace PipeMethodCalls
{
    /// <summary>
    /// Turns the messages into bytes and back.
    /// </summary>
    public interface IPipeSerializer
    {
        byte[] Serialize(object o);

        object Deserialize(byte[] data, Type type);
    }

    internal class PipeRequest
    {
        public string MethodName { get; set; }

        public object[] Parameters { get; set; }
    }

    internal class PipeResponse
    {
        public bool Succeeded { get; set; }

        public object Data { get; set; }

        public string Error { get; set; }
    }

    internal static class PipeFraming
    {
        public static async Task WriteAsync(Stream stream, byte[] message, CancellationToken cancellationToken)
        {
            await stream.WriteAsync(BitConverter.GetBytes(message.Length), 0, 4, cancellationToken);
            await stream.WriteAsync(message, 0, message.Length, cancellationToken);
            await stream.FlushAsync(cancellationToken);
        }

        /// <summary>
        /// Reads one message; null when the other end has closed the pipe.
        /// </summary>
        public static async Task<byte[]> ReadAsync(Stream stream, CancellationToken cancellationToken)
        {
            var length = await ReadExactlyAsync(stream, 4, cancellationToken);
            return length == null ? null : await ReadExactlyAsync(stream, BitConverter.ToInt32(length, 0), cancellationToken);
        }

        private static async Task<byte[]> ReadExactlyAsync(Stream stream, int count, CancellationToken cancellationToken)
        {
            var buffer = new byte[count];
            var offset = 0;
            while (offset < count)
            {
                var read = await stream.ReadAsync(buffer, offset, count - offset, cancellationToken);
                if (read == 0) return null;
                offset += read;
            }

            return buffer;
        }
    }
}
