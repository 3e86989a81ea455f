/*
 * Lazily cuts a string into consecutive pieces of at most MaxColumnNumber characters each, keeping
 * their order.
 */
using System.Collections.Generic;
using System.Linq;

namespace As400TerminalIntegration
{
    public static partial class As400TerminalExecutor
    {
        private static IEnumerable<string> InSplitsOf(string str)
        {
            // An empty string yields no pieces; with a limit of 80, 170 characters give pieces of
            // 80, 80 and 10.
            while(str.Length>0) {
                yield return new string(str.Take(MaxColumnNumber).ToArray());
                str = new string(str.Skip(MaxColumnNumber).ToArray());
            }
        }
    }
}
