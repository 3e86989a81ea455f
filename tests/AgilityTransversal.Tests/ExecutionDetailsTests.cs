using AgilityTransversal;
using Xunit;

public class ExecutionDetailsTests
{
    [Fact]
    public void ExecutionDetails_LoadsAndKeepsTheAutomationName()
    {
        Assert.Equal("Invoices", new ExecutionDetails { AutomationName = "Invoices" }.AutomationName);
    }
}
