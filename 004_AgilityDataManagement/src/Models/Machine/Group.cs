/*
 * Maps a group from JSON: its id, name, company id and list of automations. The list stays null
 * when the auto key is absent.
 */
using System.Collections.Generic;
using Newtonsoft.Json;

namespace AgilityDataManagement.Models.Machine
{
    public class Group
    {
        [JsonProperty("gid")] public int Id { get; set; }

        [JsonProperty("name")] public string Name { get; set; }


        [JsonProperty("cid")] public int CompanyId { get; set; }

        [JsonProperty("auto")] public List<Automation> Automations { get; set; }
    }
}
