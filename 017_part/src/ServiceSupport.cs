/// <summary>
/// Hidden texts of the service (names, messages, file names); each is given back as its number.
/// </summary>
internal static class ServiceSupport {
    internal static string GetString(int id) {
        return id.ToString();
    }
}
