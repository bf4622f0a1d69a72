/*
 * A Json.NET converter that writes a string value verbatim into the JSON output, unquoted and
 * unescaped. Reading hands back the existing value unchanged.
 */
using Newtonsoft.Json;
using System;

namespace Jallavik.Cms.Framework.UI.Controls.ZenteTo.Core
{
    public class RawStringJsonConverter : JsonConverter
    {
        public override Boolean CanConvert(Type objectType)
        {
            return true;
        }
        public override object ReadJson(JsonReader reader, Type objectType, object existingValue, JsonSerializer serializer)
        {
            return existingValue; ;
        }
        public override void WriteJson(JsonWriter writer, object value, JsonSerializer serializer)
        {
            // A value that is not a string becomes null through the as cast.
            writer.WriteRawValue(value as string);
        }
    }
}
