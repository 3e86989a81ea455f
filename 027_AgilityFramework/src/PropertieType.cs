namespace AgilityFramework {
    /// <summary>
    /// Kind of an aliased step property.
    /// </summary>
    public enum PropertieType {
    }
}
