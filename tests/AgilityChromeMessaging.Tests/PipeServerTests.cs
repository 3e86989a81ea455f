using System;
using System.Collections.Concurrent;
using System.IO;
using System.IO.Pipes;
using System.Reflection;
using System.Runtime.Serialization;
using System.Text;
using System.Threading;
using AgilityLog;
using Xunit;

public class PipeServerTests
{
    const BindingFlags Members = BindingFlags.Instance | BindingFlags.Public | BindingFlags.NonPublic;

    [Theory]
    [InlineData(true)]
    [InlineData(false)]
    public void PipeListensAgainAfterARequestWhoseHandlerThrowsOrWhoseClientLeavesBeforeTheReply(bool handlerThrows)
    {
        // The constructor's pipe access rules are Windows only, so the server is built without them.
        var type = typeof(MessageChannel).Assembly.GetType("PipeServer");
        var server = FormatterServices.GetUninitializedObject(type);
        var name = "ChromeHostTest" + Guid.NewGuid().ToString("N");
        var pipe = type.GetField("_pipestream", Members);
        type.GetField("_pipename", Members).SetValue(server, name);
        type.GetField("_log", Members).SetValue(server, new Log(Log.AgilityApplication.System, false, Path.GetTempPath(), name));
        type.GetMethod("InitPipeServer", Members).Invoke(server, null);

        var received = new BlockingCollection<string>();
        var firstClientGone = new ManualResetEventSlim();
        type.GetMethod("AddHandler").Invoke(server, new object[] { (PipeMessageHandler)(text =>
        {
            received.Add(text);
            if (text == "first" && handlerThrows)
                throw new InvalidOperationException("handler failed");
            if (text == "first")
                firstClientGone.Wait(5000);
            type.GetMethod("Send").Invoke(server, new object[] { "reply" });
        }) });

        foreach (var request in new[] { "first", "second" })
        {
            var served = pipe.GetValue(server);
            using (var client = new NamedPipeClientStream(".", name, PipeDirection.InOut))
            {
                client.Connect(5000);
                client.Write(Encoding.UTF8.GetBytes(request), 0, request.Length);
                Assert.True(received.TryTake(out var text, 5000), request + " not received");
                Assert.Equal(request, text);
            }
            firstClientGone.Set();
            Assert.True(SpinWait.SpinUntil(() => pipe.GetValue(server) != served, 5000), "no new listening pipe after " + request);
        }
    }
}
