/*
 * Represents a MethodInfo in JSON as an object holding the method name and the full name of its
 * declaring type. Read resolves the type through TypeSearchUtil and then looks the method up by
 * name. It throws JsonException when either the type or the method is absent.
 */
using System;
using System.Reflection;
using System.Text.Json;
using System.Text.Json.Nodes;
using System.Text.Json.Serialization;

namespace Autodesk.AutoCAD.JsonSerializable
{
    public class SystemMethonConverter : JsonConverter<MethodInfo>
    {
        public override bool CanConvert(Type typeToConvert)
        {
            return typeof(MethodInfo).IsAssignableFrom(typeToConvert);
        }

        public override MethodInfo? Read(ref Utf8JsonReader reader, Type typeToConvert, JsonSerializerOptions options)
        {
            using (JsonDocument doc = JsonDocument.ParseValue(ref reader))
            {
                JsonElement root = doc.RootElement;
                var MethodName = root.GetProperty("Name").GetString();
                var type = root.GetProperty("ClassName").GetString();
                var classType = TypeSearchUtil.FindTypeInLoadedAssemblies(type);
                if (classType == null)
                {
                    throw new JsonException($"Class type '{type}' not found.");
                }

                // GetMethod with only a name matches public methods and ignores parameters, since
                // none are recorded. An overloaded name makes it throw AmbiguousMatchException.
                var method = classType.GetMethod(MethodName);
                if (method == null)
                {
                    throw new JsonException($"Method '{MethodName}' not found in class '{classType}'.");
                }

                return method;
            }
        }

        public override void Write(Utf8JsonWriter writer, MethodInfo obj, JsonSerializerOptions options)
        {
            writer.WriteStartObject();
            writer.WriteString("Name", obj.Name);
            // For a closed generic type, FullName embeds assembly-qualified arguments, and the
            // type search cuts these down to the text before the first comma.
            writer.WriteString("ClassName", obj.DeclaringType.FullName);
            writer.WriteEndObject();
        }
    }
}
