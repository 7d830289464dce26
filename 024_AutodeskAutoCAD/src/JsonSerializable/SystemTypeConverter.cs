/*
 * Writes a Type as an object whose single "Data" property holds its full name, and reads it back
 * by searching the loaded assemblies for that name. Read throws JsonException when no loaded
 * assembly yields the type, so the defining assembly must be loaded before deserialization.
 */
using Autodesk.AutoCAD.JsonSerializable;
using System;
using System.Text.Json;
using System.Text.Json.Nodes;
using System.Text.Json.Serialization;

namespace Autodesk.AutoCAD.JsonSerializable
{
    public class SystemTypeConverter : JsonConverter<Type>
    {
        public override bool CanConvert(Type typeToConvert)
        {
            return typeof(Type).IsAssignableFrom(typeToConvert);
        }

        public override Type? Read(ref Utf8JsonReader reader, Type typeToConvert, JsonSerializerOptions options)
        {
            using (JsonDocument doc = JsonDocument.ParseValue(ref reader))
            {
                JsonElement root = doc.RootElement;
                var typeName = root.GetProperty("Data").GetString();
                Type classType = TypeSearchUtil.FindTypeInLoadedAssemblies(typeName);

                if (classType == null)
                {
                    throw new JsonException($"Type '{typeName}' not found.");
                }

                return classType;
            }
        }

        public override void Write(Utf8JsonWriter writer, Type obj, JsonSerializerOptions options)
        {
            writer.WriteStartObject();
            // No assembly name is stored, so if two loaded assemblies define the same full name,
            // the first one searched wins.
            writer.WriteString("Data", obj.FullName);
            writer.WriteEndObject();
        }
    }
}
