/*
 * Writes booleans as the JSON strings "true" and "false" and reads them back; a string token
 * counts as true only when it is exactly "true", and other tokens go to the serializer.
 */
using System;
using Newtonsoft.Json;
using Newtonsoft.Json.Linq;

namespace AgilityDataManagement.Serializers
{
    public class CustomBoolSerializer : JsonConverter
    {
        public override void WriteJson(JsonWriter writer, object value, JsonSerializer serializer)
        {
            JToken.FromObject((bool)value ? "true" : "false").WriteTo(writer);
        }

        public override object ReadJson(JsonReader reader, Type objectType, object existingValue, JsonSerializer serializer)
        {
            if (reader.TokenType == JsonToken.String)
            {
                // The comparison is case-sensitive, so "True", "yes" or "1" as strings all read as
                // false.
                return reader.Value.ToString() == "true";
            }

            // Genuine JSON booleans and other non-string tokens are deserialized normally as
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
            return true;
        }
    }
}
