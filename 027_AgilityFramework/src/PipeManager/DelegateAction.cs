using System.Collections.Generic;

namespace AgilityFramework.PipeManager {
    /// <summary>
    /// Handler of the arguments a <see cref="PipeServer"/> receives.
    /// </summary>
    public delegate void DelegateAction(Dictionary<string, string> args);
}
