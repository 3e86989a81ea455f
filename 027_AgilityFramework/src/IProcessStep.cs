using System;

namespace AgilityFramework {
    /// <summary>
    /// A step of an automation whose outputs can be registered as variables.
    /// </summary>
    public interface IProcessStep {
        Guid? ProcessStepId { get; }
    }
}
