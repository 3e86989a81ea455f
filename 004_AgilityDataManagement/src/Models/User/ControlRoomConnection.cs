/*
 * Holds control-room credentials and a cache of password vaults matched by automation hash.
 * IsValidResponse either reuses a cached vault when the response is blank, or parses the response
 * into a PasswordVault, tags it with the hash and, on success, replaces the cached entry for that
 * hash. GetData then decrypts a vault's data and reshapes the payload into an object holding the
 * master key and a Credential array of Name/Value pairs, optionally wrapped as a %Secure...%
 * token. Most failures are logged and come back as false or an empty string; a missing hash
 * throws.
 */
using System;
using System.Collections.Generic;
using System.Linq;
using AgilityLog;
using Newtonsoft.Json;
using Newtonsoft.Json.Linq;

namespace AgilityDataManagement.Models.User
{
    public class ControlRoomConnection
    {
        /// <summary>
        /// Vaults accepted by IsValidResponse; a successful response replaces the first entry that
        /// matches its hash.
        /// </summary>
        public List<PasswordVault> AvailableVaults = new List<PasswordVault>();

        public ControlRoomConnection()
        {
        }

        /// <summary>
        /// Excluded from JSON, so the connected flag is never serialized with the credentials.
        /// </summary>
        [JsonIgnore]
        public bool IsConnected { get; set; }

        public string Username { get; set; }

        public string Password { get; set; }

        public bool IsValidResponse(string response, string automationHash, out PasswordVault vault)
        {
            vault = null;

            // A blank or null hash throws before any lookup, unlike the other failures here, which
            // return false.
            if (string.IsNullOrWhiteSpace(automationHash))
            {
                throw new ArgumentNullException("Automation hash is mandatory!");
            }

            // A cached vault matches if its hash equals the given one or if its data string
            // contains the hash; the first match wins.
            var existingVault = AvailableVaults.FirstOrDefault(v => v.AutomationHash == automationHash || v.data?.Contains(automationHash) == true);

            // A blank response is accepted only when a cached vault exists; otherwise it goes on
            // to parsing below.
            if (string.IsNullOrWhiteSpace(response) && existingVault != null)
            {
                vault = existingVault;

                return true;
            }

            try
            {
                // Any exception from parsing or tagging is logged and the method returns false.
                vault = JsonConvert.DeserializeObject<PasswordVault>(response);
                vault.AutomationHash = automationHash;
            }
            catch (Exception e)
            {
                Log.StaticError(nameof(ControlRoomConnection), "IsValidResponse", e.Message, string.Empty);

                return false;
            }

            // Both the Success flag and the exact code "SUCCESS" are required; otherwise the
            // parsed vault still comes back through out but is not cached.
            if (vault.Success && vault.Code == "SUCCESS")
            {
                if (existingVault != null)
                {
                    // Removing the old entry first keeps a single matching entry, so later blank
                    // responses reuse the fresh vault.
                    AvailableVaults.Remove(existingVault);
                }

                AvailableVaults.Add(vault);

                return true;
            }

            return false;
        }

        /// <summary>
        /// Returns an empty string for blank data; addSecureParam chooses between the raw
        /// credential JSON and the %Secure...% wrapped form.
        /// </summary>
        public string GetData(PasswordVault vault, bool addSecureParam = true)
        {
            if (string.IsNullOrWhiteSpace(vault.data))
            {
                return string.Empty;
            }

            // Decryption runs outside the try, so an exception it raises reaches the caller
            // instead of being logged.
            var decrypted = AgilityTransversal.Cryptograpy.ServiceEncryption.ControlRoomEncryption.Decrypt(vault.data);
            string result;

            try
            {
                // With CheckAdditionalContent off, text after the first JSON value in the
                // decrypted string is ignored.
                var payload = JsonConvert.DeserializeObject<ControlRoomPayload>(decrypted, new JsonSerializerSettings { CheckAdditionalContent = false });
                // For example, Master_Key "k" with one entry {Key:"a",Value:"b"} becomes
                // {"_ENTERPRISE_MASTER_KEY":"k","Credential":[{"Name":"a","Value":"b"}]}.
                var credentials = new JObject { { "_ENTERPRISE_MASTER_KEY", payload.Master_Key } };
                var credentialEntries = new JArray();

                // A missing Secure_Automation list throws here and ends in the catch, so the
                // result is an empty string.
                foreach (var value in payload.Secure_Automation)
                {
                    credentialEntries.Add(new JObject { { "Name", value.Key }, { "Value", value.Value } });
                }

                credentials.Add("Credential", credentialEntries);

                // The wrapped form escapes every forward slash, so {"x":"a/b"} becomes
                // %Secure{"x":"a\/b"}%.
                result = addSecureParam
                    ? "%Secure" +
                             credentials
                                .ToString(Formatting.None)
                                .Replace("/", @"\/") + "%"
                    : credentials.ToString(Formatting.None);
            }
            catch (Exception e)
            {
                Log.StaticError(nameof(ControlRoomConnection), "GetData", e.Message, string.Empty);
                Log.StaticError(nameof(ControlRoomConnection), "GetData", "Unable to decrypt Vault data", string.Empty);
                result = string.Empty;
            }

            return result;
        }

        /// <summary>
        /// Shape of each Secure_Automation item in the decrypted payload.
        /// </summary>
        private sealed class SecureEntry
        {
            public string Key { get; set; }

            public string Value { get; set; }
        }

        /// <summary>
        /// Decrypted payload shape; GetData reads only Secure_Automation and Master_Key.
        /// </summary>
        private sealed class ControlRoomPayload
        {
            public string Id { get; set; }

            public string Name { get; set; }

            public string Secure { get; set; }

            public List<SecureEntry> Secure_Automation { get; set; }

            public string Master_Key { get; set; }
        }
    }
}
