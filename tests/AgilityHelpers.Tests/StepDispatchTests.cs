using System;
using System.Collections;
using System.Collections.Generic;
using System.Linq;
using System.Reflection;
using System.Threading.Tasks;
using AgilityFramework.PipeManager;
using As400TerminalIntegration.Tests;
using Xunit;

namespace AgilityHelpers.Tests
{
    public class StepDispatchTests
    {
        static readonly string MenuScreen = FakeTerminal.MakeScreen("MAIN MENU", "    Customer: ACME LTDA", "Order     12345     Open", "Order     12346     Closed", "Order     12347     Open");
        const string Menu = "{\"ScreenName\":\"Menu\",\"ScreenParams\":[{\"Row\":1,\"Text\":\"MAIN MENU\"}]}";

        public StepDispatchTests()
        {
            FakeTerminal.Screen = MenuScreen;
            FakeTerminal.AttachExecutor();
        }

        /// <summary>
        /// Picks the step as MainWindow.ServerBot_PipeAction does: the registry entry named by the
        /// request's action.
        /// </summary>
        static PipeProcessStep Run(params string[] keysAndValues)
        {
            var request = new Dictionary<string, string>();
            for (int i = 0; i < keysAndValues.Length; i += 2)
                request.Add(keysAndValues[i], keysAndValues[i + 1]);
            Type registration = typeof(TerminalStep).Assembly.GetType("StepRegistration");
            var registry = (IList)registration.GetField("Registry").GetValue(null);
            if (registry.Count == 0)
                Activator.CreateInstance(registration, true);
            var entry = registry.Cast<object>().First(x => (string)registration.GetField("Name").GetValue(x) == request["action"]);
            var step = (PipeProcessStep)registration.GetField("Step").GetValue(entry);
            step.DataResponse = string.Empty;
            step.ExecuteProcess(request);
            return step;
        }

        static PipeProcessStep Terminal(string hostAction, params string[] keysAndValues)
        {
            return Run(new[] { "action", "HostAction", "HostAction", hostAction }.Concat(keysAndValues).ToArray());
        }

        [Fact]
        public void TerminalRequest_ReachesItsCase()
        {
            Assert.Equal("12345\r\n12346".Replace("\r\n", Environment.NewLine), Terminal("GetText", "x1", "3", "y1", "5", "x2", "11", "y2", "15").DataResponse);
            Assert.Equal("Customer", Terminal("GetScreenTextRange", "x1", "2", "y1", "5", "x2", "8").DataResponse);
            Assert.Equal("2,5", Terminal("SearchText", "text", "Customer").DataResponse);
            Assert.Equal("4", Terminal("FindText", "x1", "3", "y1", "6", "x2", "1", "y2", "80", "text", "Closed").DataResponse);
            Assert.Equal("Menu", Terminal("GetScreen", "screen_recognition", "[" + Menu + "]").DataResponse);
            Terminal("SetCursorPosition", "x1", "3", "y1", "5");
            Assert.Equal("3,5", Terminal("GetCursorPosition").DataResponse);
            Assert.True(Terminal("SendKeys", "keys", "ABC", "x1", "2", "y1", "1").IsSuccess);
            Assert.Equal("ABC", FakeTerminal.Keys);
            Assert.Equal(81, FakeTerminal.Cursor);
        }

        [Fact]
        public void TerminalRequest_FailsOnTextNotFoundAndUnknownAction()
        {
            Assert.Throws<Exception>(() => Terminal("FindText", "x1", "3", "y1", "6", "x2", "1", "y2", "80", "text", "99999"));
            Assert.Throws<NotSupportedException>(() => Terminal("HostAction"));
        }

        [Fact]
        public void Disconnect_ForgetsTheCurrentSession()
        {
            Terminal("GetCursorPosition", "session", "S1");
            Assert.Equal("S1", TerminalStep.CurrentSession);
            Terminal("disconnect", "session", "S1");
            Assert.Equal(string.Empty, TerminalStep.CurrentSession);
        }

        [Fact]
        public void WaitScreen_PollsInSecondsUntilTheTimeout()
        {
            FakeTerminal.Screen = FakeTerminal.MakeScreen("SIGN ON");
            Task.Delay(300).ContinueWith(t => FakeTerminal.Screen = MenuScreen);
            Assert.Equal("True", Terminal("WaitScreen", "screen_recognition", Menu, "TimeoutInSeconds", "2", "PollingIntervalInSeconds", "1").DataResponse);
        }

        [Fact]
        public void ImageSearch_CallsTheLibraryOfTheProcessBitness()
        {
            var error = Assert.ThrowsAny<Exception>(() => Run("action", "ImageSearch", "x1", "0", "y1", "0", "x2", "10", "y2", "10", "ImageSearchPath", "image.png"));
            Assert.Contains("ImageSearchDLLx" + (Environment.Is64BitProcess ? "64" : "32"), (error.InnerException ?? error).Message);
        }
    }
}
