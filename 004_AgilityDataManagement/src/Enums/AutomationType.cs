/*
 * Lists the four kinds of automation, which CustomAutomationTypeSerializer maps to text labels.
 */
namespace AgilityDataManagement.Enums
{
    public enum AutomationType
    {
        Manual,
        Hidden,
        Automatic,
        Url
    }
}
