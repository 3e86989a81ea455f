using System;
using System.Collections.Generic;
using System.Text;
using As400TerminalIntegration.Models;
using Xunit;

namespace As400TerminalIntegration.Tests
{
    public class ScreenTextTests
    {
        public ScreenTextTests()
        {
            FakeTerminal.Screen = FakeTerminal.MakeScreen(
                "MAIN MENU".PadRight(79) + "#",
                "    Customer: ACME LTDA",
                "Order     12345     Open",
                "Order     12346     Closed",
                "Order     12347     Open",
                "", "", "", "", "", "", "", "", "", "", "", "", "", "", "", "", "", "",
                "F3=Exit");
            FakeTerminal.AttachExecutor();
            As400TerminalExecutor.MaxColumnNumber = 80;
        }

        [Fact]
        public void GetAreaText_CutsRowsFromStartRowBeforeEndRowAndColumnsInclusive()
        {
            Assert.Equal(new[] { "12345", "12346" }, As400TerminalExecutor.GetAreaText(3, 5, 11, 15));
        }

        [Fact]
        public void FindWordInRange_GivesScreenRowOrZero()
        {
            Assert.Equal(5, As400TerminalExecutor.FindWordInRange(3, 6, 1, 80, "12347"));
            Assert.Equal(0, As400TerminalExecutor.FindWordInRange(3, 6, 1, 80, "99999"));
            // "Closed" is on row 4 but beyond column 10.
            Assert.Equal(0, As400TerminalExecutor.FindWordInRange(3, 6, 1, 10, "Closed"));
        }

        [Fact]
        public void Positions_MapToRowAndColumn()
        {
            Assert.Equal("Customer: ACME", As400TerminalExecutor.GetScreenTextRange(2, 5, 14));
            Assert.Equal(Tuple.Create(2, 5), As400TerminalExecutor.SearchText("Customer"));
            Assert.Equal(Tuple.Create(1, 80), As400TerminalExecutor.SearchText("#"));
            FakeTerminal.Cursor = 165;
            Assert.Equal(Tuple.Create(3, 5), As400TerminalExecutor.GetCursorPosition());
        }

        [Fact]
        public void GetScreenAndWaitScreen_RecogniseTheScreenByRowTexts()
        {
            var orders = Screen("Orders", 3, "Order", 24, "F9");
            var menu = Screen("Menu", 1, "MAIN MENU", 24, "F3=Exit");
            Assert.Equal("Menu", As400TerminalExecutor.GetScreen(new[] { orders, menu }));
            Assert.Equal(string.Empty, As400TerminalExecutor.GetScreen(new[] { orders }));
            Assert.True(As400TerminalExecutor.WaitScreen(menu, 1, 3));
            Assert.False(As400TerminalExecutor.WaitScreen(orders, 1, 2));
        }

        [Fact]
        public void ExecuteAction_SortsReturnCodesIntoSuccessAndError()
        {
            var engine = new global::As400TerminalIntegration.As400TerminalIntegration();
            FakeTerminal.Attach(engine);
            string response;
            FakeTerminal.ReturnCode = 21;
            Assert.Equal(As400TerminalResponse.Success, engine.ExecuteAction(As400TerminalActions.SendKeys, new StringBuilder("A"), 1, 0, out response));
            FakeTerminal.ReturnCode = 9;
            Assert.Equal(As400TerminalResponse.Error, engine.ExecuteAction(As400TerminalActions.SendKeys, new StringBuilder("A"), 1, 0, out response));
            Assert.Equal(As400TerminalErrors.ErrorsDictionary[9], response);
            var error = Assert.Throws<Exception>(() => engine.ExecuteAction(As400TerminalActions.SendKeys, new StringBuilder("A"), 1, 0, out response, true));
            Assert.Equal(As400TerminalErrors.ErrorsDictionary[9], error.Message);
        }

        [Fact]
        public void Client_WithTheSessionJustDisconnected_ConnectsAgain()
        {
            As400TerminalExecutor.ConnectToSession("A");
            As400TerminalExecutor.DisconnectToSession("A");
            FakeTerminal.Session = null;
            As400TerminalExecutor.Client = new Client();
            Assert.Equal("A", FakeTerminal.Session);
        }

        class Client : IAs400ClientExecutor
        {
            public string SessionId => "A";
        }

        static As400ScreenRecognition Screen(string name, int row1, string text1, int row2, string text2)
        {
            return new As400ScreenRecognition
            {
                ScreenName = name,
                ScreenParams = new List<As400ScreenRecognitionParams>
                {
                    new As400ScreenRecognitionParams { Row = row1, Text = text1 },
                    new As400ScreenRecognitionParams { Row = row2, Text = text2 },
                }
            };
        }
    }
}
