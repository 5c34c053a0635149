namespace evrilix.ListLabel23.AdhocDesign.Utils
{
    using System;
    using System.Collections.Generic;
    using System.Linq;
    using Newtonsoft.Json;

    /// <summary>
    /// Writes a set of strings as a plain JSON array and reads it back into a new set.
    /// </summary>
    internal class StringHashSetJsonConverter : JsonConverter
    {
        public override bool CanConvert(Type objectType) => objectType == typeof(HashSet<string>);

        public override object ReadJson(JsonReader reader, Type objectType, object existingValue, JsonSerializer serializer)
        {
            var items = serializer.Deserialize<List<string>>(reader);
            return items == null ? null : new HashSet<string>(items);
        }

        public override void WriteJson(JsonWriter writer, object value, JsonSerializer serializer)
        {
            serializer.Serialize(writer, ((HashSet<string>)value).ToArray());
        }
    }
}
