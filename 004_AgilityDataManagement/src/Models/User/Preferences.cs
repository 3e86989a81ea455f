/*
 * Stores a user's language and an OAuth2 flag that starts out true.
 */
namespace AgilityDataManagement.Models.User
{
    public class Preferences
    {
        public string Language { get; set; }

        public bool OAuth2 { get; set; } = true;
    }
}
