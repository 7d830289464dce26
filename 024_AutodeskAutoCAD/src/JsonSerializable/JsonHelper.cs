/*
 * Entry points for converting objects to and from JsonNode trees with one shared options instance.
 * That instance registers all five custom converters, so bitmaps, data tables, Type and MethodInfo
 * values and IJsonSerializable objects use them wherever they appear in the graph.
 */
using System.Text.Json;
using System.Text.Json.Nodes;
using System.Text.Json.Serialization;

namespace Autodesk.AutoCAD.JsonSerializable
{
    public static class JsonHelper
    {
        private static JsonSerializerOptions g_SerializerOptions = new JsonSerializerOptions()
        {
            Converters = {
                    new CustomClassConverter(),
                    new BitMapConverter(),
                    new DataTableConverter(),
                    new SystemTypeConverter(),
                    new SystemMethonConverter()
                 }
        };

        public static JsonNode SerializeToJson(object obj)
        {
            if (obj == null)
            {
                return null;
            }

            // Passing the runtime type rather than object serializes the members of the actual
            // class.
            return JsonSerializer.SerializeToNode(obj, obj.GetType(), g_SerializerOptions);
        }

        public static T DeserializeFromJson<T>(JsonNode jsonNode)
        {
            if (jsonNode == null)
            {
                return default;
            }

            // Plain values that already convert to T are returned directly; anything else goes
            // through the full deserializer with the custom converters.
            if (jsonNode is JsonValue jsonValue)
            {
                if (jsonValue.TryGetValue(out T result))
                {
                    return result;
                }
            }

            return JsonSerializer.Deserialize<T>(jsonNode, g_SerializerOptions);
        }

        public static bool IsCustomType(JsonNode node)
        {
            return node[CustomClassConverter.TypeNodeName] != null;
        }
    }
}
