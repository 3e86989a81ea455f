/*
 * Carries one automation status report, serialized with Newtonsoft.Json under snake_case keys. The
 * defaults record the current Windows domain, machine name and local time when an instance is
 * created, and leave the group id, automation id and status as the string "0".
 */
using System;
using Newtonsoft.Json;

namespace AgilityDataManagement.Models.Automation
{
    public class AutomationStatus
    {
        [JsonProperty("domain")]
        public string DomainName { get; set; } = Environment.UserDomainName;

        [JsonProperty("machine")]
        public string MachineName { get; set; } = Environment.MachineName;

        [JsonProperty("group_id")]
        public string GroupId { get; set; } = "0";

        [JsonProperty("automation_id")]
        public string AutomationId { get; set; } = "0";

        [JsonProperty("automation_status")]
        public string Status { get; set; } = "0";

        [JsonProperty("comments")]
        public string Comments { get; set; }

        /// <summary>
        /// The local time is formatted as text with no time zone, and it is captured once at
        /// construction rather than when the object is serialized.
        /// </summary>
        [JsonProperty("status_created_at")]
        public string CreatedAt { get; set; } = DateTime.Now.ToString("yyyy-MM-dd HH:mm:ss");

        [JsonProperty("progress_instance")]
        public int ProgressInstance { get; set; } = 0;

    }
}
