namespace AgilityFramework.EventArgs {
    /// <summary>
    /// Actions that one Agility program asks of another.
    /// </summary>
    public enum AgilityActions {
        ShowMenu,
        ExecuteCommand,
        RunAutomation,
        ExecuteAutomation,
        RefreshAutomationsList,
        SendNotification
    }
}
