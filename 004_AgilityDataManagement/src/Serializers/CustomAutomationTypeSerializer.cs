/*
 * Converts AutomationType values to and from the JSON labels SERVICE, WEB URL, HIDDEN and Manual.
 * Writing parses the value's string form back into the enum and emits its label. Reading maps a
 * string token case-insensitively, turns anything unrecognised into Manual, and hands non-string
 * tokens to the serializer.
 */
using System;
using AgilityDataManagement.Enums;
using Newtonsoft.Json;
using Newtonsoft.Json.Linq;

namespace AgilityDataManagement.Serializers
{
    public class CustomAutomationTypeSerializer : JsonConverter
    {
        public override void WriteJson(JsonWriter writer, object value, JsonSerializer serializer)
        {
            // value.ToString() must parse as an AutomationType name or number, otherwise
            // Enum.Parse throws.
            var automationType = (AutomationType)Enum.Parse(typeof(AutomationType), value.ToString());
            string typeText;
            switch (automationType)
            {
                case AutomationType.Automatic:
                    typeText = "SERVICE";
                    break;

                case AutomationType.Url:
                    typeText = "WEB URL";
                    break;

                case AutomationType.Hidden:
                    typeText = "HIDDEN";
                    break;
                // Manual, and any value without its own case, is written as "Manual".
                default:
                    typeText = "Manual";
                    break;
            }

            JToken.FromObject(typeText).WriteTo(writer);
        }

        public override object ReadJson(JsonReader reader, Type objectType, object existingValue, JsonSerializer serializer)
        {
            // Matching uses the current culture and ignores case, so "service" reads as Automatic,
            // while "manual", "" or any other string falls back to Manual.
            if (reader.TokenType == JsonToken.String)
            {
                return
                    reader.Value.ToString().Equals("SERVICE", StringComparison.CurrentCultureIgnoreCase)
                    ? AutomationType.Automatic :
                    reader.Value.ToString().Equals("HIDDEN", StringComparison.CurrentCultureIgnoreCase)
                    ? AutomationType.Hidden :
                    reader.Value.ToString().Equals("WEB URL", StringComparison.CurrentCultureIgnoreCase)
                    ? AutomationType.Url
                    : AutomationType.Manual;
            }

            // Non-string tokens, such as numbers, are deserialized by the serializer as
            // objectType.
            return serializer.Deserialize(reader, objectType);
        }

        /// <summary>
        ///     Can Convert method.
        /// </summary>
        /// <returns>true.</returns>
        /// <param name="objectType">Object type.</param>
        public override bool CanConvert(Type objectType)
        {
            // Returns true for every type, so which members use this converter depends only on
            // where it is attached.
            return true;
        }
    }
}
