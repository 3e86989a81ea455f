/*
 * Holds the JSON reply to a status report: a success flag, a message, and a progress_instance
 * number that uses the same key as the field sent in AutomationStatus.
 */
using Newtonsoft.Json;

namespace AgilityDataManagement.Models.Automation
{
    public class AutomationStatusResponse
    {
        [JsonProperty("success")]
        public bool Success { get; set; }

        [JsonProperty("message")]
        public string Message { get; set; }

        [JsonProperty("progress_instance")]
        public int ProgressInstance { get; set; }
    }
}
