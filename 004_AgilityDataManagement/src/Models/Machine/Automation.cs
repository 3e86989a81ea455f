/*
 * Maps one automation entry of a group from its JSON keys. The realtime and secure keys pass
 * through CustomBoolSerializer, and hidden passes through CustomAutomationTypeSerializer. Those
 * converters, not the property types, decide the wire form of those three keys.
 */
using AgilityDataManagement.Enums;
using AgilityDataManagement.Serializers;
using Newtonsoft.Json;

namespace AgilityDataManagement.Models.Machine
{
    public class Automation
    {
        [JsonProperty("auto_id")] public int Id { get; set; }

        [JsonProperty("name")] public string Name { get; set; }

        [JsonProperty("file")] public string FileName { get; set; }

        [JsonProperty("realtime")]
        [JsonConverter(typeof(CustomBoolSerializer))]
        public bool IsRealtime { get; set; }

        [JsonProperty("version")] public string Version { get; set; }

        [JsonProperty("hash")] public string Hash { get; set; }

        [JsonProperty("hidden")]
        [JsonConverter(typeof(CustomAutomationTypeSerializer))]
        public AutomationType AutomationType { get; set; }

        [JsonProperty("key")] public string Password { get; set; }

        [JsonProperty("url")] public string Url { get; set; }

        [JsonProperty("secure")]
        [JsonConverter(typeof(CustomBoolSerializer))]
        public bool IsSecure { get; set; }

        /// <summary>
        /// This property has no JsonProperty attribute, so it is read and written under its own
        /// property name, and it stays 0 until something sets it.
        /// </summary>
        public int AssociatedProcessId { get; set; }
    }
}
