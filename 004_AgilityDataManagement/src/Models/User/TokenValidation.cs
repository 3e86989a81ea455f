/*
 * Holds a token-validation result: success flag, numeric code, error text, and the token and date
 * as strings.
 */
using AgilityDataManagement.Models.Automation;

namespace AgilityDataManagement.Models.User
{
    public class TokenValidation
    {
        public bool Success { get; set; }

        public int Code { get; set; }

        public string Error { get; set; }

        public string token { get; set; }

        public string date { get; set; }
    }
}
