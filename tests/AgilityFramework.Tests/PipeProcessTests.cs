using System;
using System.Diagnostics;
using System.IO;
using AgilityFramework.PipeManager;
using Xunit;

namespace AgilityFramework.Tests
{
    public class PipeProcessTests
    {
        [Fact]
        public void SendPipeProcess_StartsTheHostTheTableNames_AndStopEndsIt()
        {
            // The table's exe is a copy of the Mono runtime that runs the test host (StepHost): Mono names a managed
            // process after the runtime's file, so the host's process is named as the table's exe, as on Windows.
            string exe = PipeProcess.PipeProcesses[nameof(PipeServerName.ServerHelpers)];
            File.Copy("/usr/bin/mono-sgen", exe, true);
            Process.Start("chmod", "+x " + Path.Combine(AppDomain.CurrentDomain.BaseDirectory, Path.GetFileName(exe))).WaitForExit();
            Environment.SetEnvironmentVariable("MONO_ENV_OPTIONS", Path.Combine(AppDomain.CurrentDomain.BaseDirectory, "StepHost.exe"));

            int host;
            try
            {
                // A step reaches the host the table names. (Under Mono Process.Responding is always false, so Start
                // cannot see a running host there and a second step would start a second one.)
                Assert.Equal("book.ods", PipeClient.SendPipeProcess(nameof(PipeServerName.ServerHelpers), PipeServerName.ServerHelpers, Tuple.Create("Open", "book.ods")));
                host = PipeProcess.Processes[nameof(PipeServerName.ServerHelpers)];
            }
            finally
            {
                Environment.SetEnvironmentVariable("MONO_ENV_OPTIONS", null);
            }

            PipeProcess.Stop(nameof(PipeServerName.ServerHelpers));
            Assert.True(Process.GetProcessById(host).WaitForExit(5000));
        }
    }
}
