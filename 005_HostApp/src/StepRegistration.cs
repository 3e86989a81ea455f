/*
 * Registers the image-search and terminal steps by name in a static list, which the pipe handler
 * searches with FirstOrDefault. Each call to the public constructor adds both entries again.
 */
using AgilityFramework.PipeManager;
using System.Collections.Generic;
using Properties = AgilityHelpers.Properties;

sealed class StepRegistration
{
    public StepRegistration()
    {
        Registry.Add(new StepRegistration(Properties.Resources.ImageSearch, new ImageSearchStep()));
        Registry.Add(new StepRegistration(Properties.Resources.HostAction, new TerminalStep()));
    }

    /// <summary>
    /// Builds one entry only and does not touch the registry.
    /// </summary>
    protected StepRegistration(string name, PipeProcessStep step)
    {
        Name = name;
        Step = step;
    }
    public static List<StepRegistration> Registry = new List<StepRegistration>();
    public string Name;
    public PipeProcessStep Step;

}
