namespace AgilityFramework {
    /// <summary>
    /// Program of the suite that is running the framework.
    /// </summary>
    public enum AgilityMode {
        Client,
        Player,
        AgilityUpdater
    }
}
