using System;

namespace AgilityFramework {
    public static class Program {
        /// <summary>
        /// Folder of the Agility installation, where the pipe server programs live.
        /// </summary>
        public static readonly string AGILITY_PATH = AppDomain.CurrentDomain.BaseDirectory.TrimEnd('\\', '/');
    }
}
