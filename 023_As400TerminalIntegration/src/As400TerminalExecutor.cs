using As400TerminalIntegration.Models;
using System;
using System.Collections.Generic;
using System.Linq;
using System.Text;

namespace As400TerminalIntegration
{
    public static partial class As400TerminalExecutor
    {
        static string apiPath;
        static string connectedSessionId;
        static bool engineStarted = false;
        static As400TerminalIntegration engine = new As400TerminalIntegration();

        static int bufferSize = 3000;

        public static ClientArchitecture Architecture = ClientArchitecture.x64;

        public static bool DisposeOnExecuteAction = false;

        public static int MaxColumnNumber = 80;

        public static IAs400ClientExecutor Client { 
            set 
            { 
                // A new session is connected only when its id differs from the current one, so
                // assigning the same client twice does not reconnect. The getter is absent, so
                // this property can only be assigned.
                if(value.SessionId != connectedSessionId)
                    ConnectToSession(value.SessionId); 
            } 
        }

        /// <summary>
        /// Loads the emulator library from the given folder and marks the engine as started. If a
        /// session id was already remembered, it reconnects to it, so a restarted engine returns to
        /// the same session.
        /// </summary>
        public static string StartEngine(string apiPath)
        {
            string initMessage = engine.LoadApi(apiPath);
            As400TerminalExecutor.apiPath = apiPath;
            engineStarted = true;
            if (!string.IsNullOrWhiteSpace(connectedSessionId))
            {
                // The reconnect belongs to the action that started the engine, so it must not
                // dispose the engine before that action runs.
                bool disposeOnExecuteAction = DisposeOnExecuteAction;
                DisposeOnExecuteAction = false;
                ConnectToSession(connectedSessionId);
                DisposeOnExecuteAction = disposeOnExecuteAction;
            }
            return initMessage;
        }

        /// <summary>
        /// Inicia uma conexão com o emulador AS400
        /// </summary>
        /// <param name="sessionId">Código da sessão (guarda o caminho de acesso e a chave de conexão do emulador IBM)</param>
        public static void ConnectToSession(string sessionId)
        {
            // The numeric argument is passed as the request length. It is kept as given, whatever
            // the length of the session id text.
            ExecuteAction(As400TerminalActions.ConnectSession, new StringBuilder(sessionId), 4);
            // Sets the presentation space to 24 rows of 80 columns. ToPosition and SplitRows
            // assume this width through MaxColumnNumber.
            ExecuteAction(As400TerminalActions.SetPresentationSpaceParams, new StringBuilder("0,0,24,80"), 7);
            // The id is stored only after both calls return, so a call that throws leaves the
            // previous id in place.
            connectedSessionId = sessionId;
        }
        /// <summary>
        /// Finaliza a conexão atual
        /// </summary>
        /// <param name="sessionId">Código da sessão (guarda o caminho de acesso e a chave de conexão do emulador IBM)</param>
        public static void DisconnectToSession(string sessionId)
        {
            ExecuteAction(As400TerminalActions.DisconnectSession, new StringBuilder(sessionId), 4);
            // Forgotten so that a restart does not reconnect to it and the same id connects again.
            connectedSessionId = string.Empty;
        }
        /// <summary>
        /// Envia texto para uma determinada posição da tela (se passada) ou de onde estiver o cursor
        /// </summary>
        /// <param name="keys">Teclas do teclado e texto a ser enviado para uma determinada posição</param>
        /// <param name="row">Coordenada da linha na tela</param>
        /// <param name="column">Coordenada da coluna na tela</param>
        public static void SendKeys(string keys, int row, int column)
        {
            // Row 0 or column 0 means the keys go to the current cursor position, because valid
            // coordinates start at 1.
            if(row!=0 && column!=0)
            {
                SetCursorPosition(row, column);
            }
            ExecuteAction(As400TerminalActions.SendKeys, new StringBuilder(keys), keys.Length);
        }
        /// <summary>
        /// Exibe o cursor numa coordenada específica
        /// </summary>
        /// <param name="row">Coordenada da linha na tela</param>
        /// <param name="column">Coordenada da coluna na tela</param>
        public static void SetCursorPosition(int row, int column)
        {
            // The empty buffer carries no data. The target is sent only as the linear position.
            ExecuteAction(As400TerminalActions.SetCursorPosition, new StringBuilder(0), 0, ToPosition(row, column));
        }

        /// <summary>
        /// Obtém a posição atual do cursor
        /// </summary>
        /// <returns name="Item1">Linha da tela</returns>
        /// <returns name="Item2">Coluna da Tela</returns>
        public static Tuple<int, int> GetCursorPosition()
        {
            ExecuteAction(As400TerminalActions.GetCursorPosition, new StringBuilder(0));
            // The engine reports the cursor as a linear position, which is converted back to a row
            // and column.
            return ToRowColumn(engine.Length);
        }

        public static string GetScreenTextRange(int row, int column, int length)
        {
            ExecuteAction(As400TerminalActions.GetPresentationSpaceText,
                new StringBuilder(bufferSize), length, ToPosition(row, column));
            System.IO.File.AppendAllText(AppDomain.CurrentDomain.BaseDirectory + "saida.txt", Environment.NewLine + engine.DataResponse);
            // Only the first length characters are returned. If the response is shorter than
            // length, Substring throws.
            return engine.DataResponse.Substring(0, length);
        }
        /// <summary>
        /// Checks the screen up to attempts times, sleeping attemptTimeout milliseconds between
        /// checks. With attempts of 0 or less it returns false without reading the screen.
        /// </summary>
        public static bool WaitScreen(As400ScreenRecognition recognition, int attemptTimeout, int attempts)
        {
            for (int attempt = 0; attempt < attempts; attempt++)
            {
                if(!string.IsNullOrEmpty(FindMatchingScreen(new As400ScreenRecognition[]{ recognition })))
                    return true;
                System.Threading.Thread.Sleep(attemptTimeout);
            }
            return false;
        }
        public static string GetScreen(IEnumerable<As400ScreenRecognition> screens)
        {
            return FindMatchingScreen(screens);
        }
        public static int FindWordInRange(int startRow, int endRow, int startColumn, int endColumn, string word)
        {
            string[] lines = GetAreaText(startRow, endRow, startColumn, endColumn);

            for (int i = 0; i < lines.Length; i++)
            {
                // Returns the absolute screen row of the first line containing the word. If no
                // line contains it, the result is 0, which is never a valid row.
                if (lines[i].Contains(word))
                    return i + startRow;
            }
            return 0;
        }
        /// <summary>
        /// Faz uma busca no conteúdo atual da tela e retorna as coordenadas da posição encontrada
        /// </summary>
        /// <param name="text">Texto a ser buscado na tela</param>
        /// <returns name="Item1">Linha da tela</returns>
        /// <returns name="Item2">Coluna da Tela</returns>
        public static Tuple<int, int> SearchText(string text)
        {
            ExecuteAction(As400TerminalActions.SearchPresentationSpace, new StringBuilder(text), text.Length);
            // The engine reports the match as a linear position, which is converted to a row and
            // column.
            return ToRowColumn(engine.Length);
        }
        /// <summary>
        /// Obtém todo o texto exibido na tela AS400
        /// </summary>
        /// <returns>Todo conteúdo visual da tela em uma única string (sem quebra de linhas)</returns>
        public static string GetScreenText()
        {
            ExecuteAction(As400TerminalActions.CopyPresentationSpace, new StringBuilder(bufferSize));
            return engine.DataResponse;
        }
        /// <summary>
        /// Obtém o texto exibido em uma área delimitada da tela
        /// </summary>
        /// <param name="startRow">Linha inicial da tela</param>
        /// <param name="endRow">Linha final da tela</param>
        /// <param name="startColumn">Coluna inicial da tela</param>
        /// <param name="endColumn">Coluna final da tela</param>
        /// <returns>O texto da área delimitada pelas coordenadas informadas como parâmetro</returns>
        public static string[] GetAreaText(int startRow, int endRow, int startColumn, int endColumn)
        {
            // Reads from column 1 of startRow for (endRow - startRow) full rows. For example,
            // startRow 3 and endRow 5 read 160 characters, which are rows 3 and 4.
            var rows = SplitRows(GetScreenTextRange(startRow, 1, (endRow - startRow) * MaxColumnNumber));
            string[] areaLines = new string[rows.Count()];
            int i = 0;
            foreach (var line in rows)
            {
                // Column arguments start at 1, so startColumn - 1 is the index into the row. For
                // example, columns 10 to 20 take 11 characters from index 9.
                areaLines[i++] = line.Substring(startColumn - 1, endColumn - startColumn + 1);
            }
            return areaLines;
        }
        /// <summary>
        /// Finaliza todos os processos, libera recursos alocados e desconecta da sessão atual
        /// </summary>
        public static void DisposeObjects()
        {
            EnsureStarted();
            engine.Dispose();
            engineStarted = false;
            // When the engine is disposed after every action, the session id and path are kept so
            // that the next action can start the engine again and reconnect.
            if (!DisposeOnExecuteAction)
            {
                connectedSessionId = string.Empty;
                apiPath = string.Empty;
            }
        }

        #region Private methods
        static int ToPosition(int row, int column)
        {
            // Positions start at 1 and run row by row. For example, row 2, column 5 gives 1 * 80 +
            // 5 = 85.
            return (row - 1) * MaxColumnNumber + column;
        }
        static Tuple<int, int> ToRowColumn(int position)
        {
            // This is the inverse of ToPosition. For example, 85 gives (2, 5) and 80 gives (1,
            // 80), because 1 is subtracted before dividing.
            return new Tuple<int, int>((int)Math.Truncate((double)(position - 1) / MaxColumnNumber) + 1, (position - 1) % MaxColumnNumber + 1);
        }
        static string FindMatchingScreen(IEnumerable<As400ScreenRecognition> screens)
        {
            // Rows of the screen are indexed from 0, so a parameter row r is checked at index r -
            // 1. A row beyond the screen text throws.
            string[] screenText = SplitRows(GetScreenText()).ToArray();
            bool match;
            foreach (var screen in screens)
            {
                match = true;
                // Every parameter of a screen must match. The first screen to match wins, so list
                // order decides ties. A screen with no parameters always matches.
                foreach (var param in screen.ScreenParams)
                {
                    if (!screenText[param.Row - 1].Contains(param.Text))
                    {
                        match = false;
                        break;
                    }
                }
                if (match)
                    return screen.ScreenName;
            }
            return string.Empty;
        }
        static IEnumerable<string> SplitRows(string text)
        {
            // Cuts the text into chunks of MaxColumnNumber characters, and the last chunk may be
            // shorter. Empty text yields no rows.
            while (text.Length > 0)
            {
                yield return new string(text.Take(MaxColumnNumber).ToArray());
                text = new string(text.Skip(MaxColumnNumber).ToArray());
            }
        }
        static void ExecuteAction(As400TerminalActions action, StringBuilder requestData, Int32 requestLength = 0, int requestPosition = 0)
        {
            EnsureStarted();
            string response;
            // Every call goes through EnsureStarted first and may dispose the engine afterwards,
            // depending on DisposeOnExecuteAction.
            engine.ExecuteAction(action, requestData, requestLength, requestPosition, out response, true);
            DisposeIfConfigured();
        }

        private static void EnsureStarted()
        {
            // The exception is thrown only if the engine is not running and no path is known to
            // start it with.
            if (!engineStarted && string.IsNullOrWhiteSpace(apiPath))
                throw new Exception("Motor do emulador não foi iniciado. Informe o caminho da pasta das dlls");
            if (!engineStarted)
                StartEngine(apiPath);
        }

        private static void DisposeIfConfigured()
        {
            if (DisposeOnExecuteAction)
                DisposeObjects();
        }
        #endregion
    }
}
