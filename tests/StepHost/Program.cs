// Test helper: a step host like 002, 022 and 005 without their window. It serves PipeServerName.ServerHelpers
// and its process id, and keeps the document a request opened for the requests that follow.
using System.Collections.Generic;
using System.Diagnostics;
using System.Threading;
using AgilityFramework.PipeManager;
using Newtonsoft.Json;

internal static class Program
{
    private static void Main()
    {
        string document = string.Empty;
        var server = new PipeServer(PipeServerName.ServerHelpers + Process.GetCurrentProcess().Id);
        server.PipeAction += args =>
        {
            if (args.ContainsKey("Open")) document = args["Open"];
            server.Response(JsonConvert.SerializeObject(new Dictionary<string, string> { { "IsSucceed", "true" }, { "Response", document } }));
        };
        server.Listen();
        Thread.Sleep(Timeout.Infinite);
    }
}
