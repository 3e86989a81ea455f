/*
 * Maps the machine record returned as JSON, including its license flag, response code and nested
 * groups. It also flattens those groups into one automation list for lookup. GetAutomation builds
 * that list again on each call and searches by id first, falling back to the file name only when
 * id is 0.
 */
using System;
using System.Collections.Generic;
using System.Linq;
using AgilityDataManagement.Interfaces;
using Newtonsoft.Json;

namespace AgilityDataManagement.Models.Machine
{
    public class Machine : IExpirable
    {
        public DateTime LastSavedDay { get; set; }

        [JsonProperty("machine_id")] public int Id { get; set; }

        [JsonProperty("machine_key")] public string Key { get; set; }

        [JsonProperty("cid")] public int CompanyId { get; set; }

        [JsonProperty("company_settings")] public string SerializedSettings { get; set; }

        [JsonProperty("machine_details")] public string SerializedDetails { get; set; }

        [JsonProperty("groups")] public List<Group> Groups { get; set; }

        /// <summary>
        /// Has no JsonProperty, so it is not filled from company_settings; that key arrives as raw
        /// text in SerializedSettings.
        /// </summary>
        public CompanySettings CompanySettings { get; set; }

        [JsonProperty("success")] public bool HasLicense { get; set; }

        [JsonProperty("code")] public int ResponseCode { get; set; }

        public List<Automation> GetAllAutomations()
        {
            var list = new List<Automation>();
            if (Groups == null) return list;

            // Groups whose Automations is null are skipped. The result follows group order and
            // keeps duplicates that appear in more than one group.
            Groups.ForEach(g => { if (g.Automations != null) list.AddRange(g.Automations); });

            return list;
        }

        public Automation GetAutomation(string filename, int id)
        {
            var list = GetAllAutomations();

            // A nonzero id wins even when a filename is given, and a missing id returns null
            // without trying the name. For example, id 5 with filename "a.exe" searches only for
            // id 5.
            if (id != 0)
            {
                return list.FirstOrDefault(x => x.Id == id);
            }

            if (!string.IsNullOrEmpty(filename))
            {
                return list.FirstOrDefault(x => x.FileName == filename);
            }

            return null;
        }
    }
}
