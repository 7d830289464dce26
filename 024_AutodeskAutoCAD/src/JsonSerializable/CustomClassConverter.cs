/*
 * Round-trips IJsonSerializable objects by tagging each one with its runtime type name. Write asks
 * the object for its own JsonNode and adds a "$type" property. Read resolves that name through
 * TypeSearchUtil, creates the type with its parameterless constructor and lets the instance fill
 * itself from the same node. This keeps the concrete class when a value is declared as an
 * interface or base type.
 */
using System;
using System.Text.Json;
using System.Text.Json.Nodes;
using System.Text.Json.Serialization;

namespace Autodesk.AutoCAD.JsonSerializable
{
    public class CustomClassConverter : JsonConverter<IJsonSerializable>
    {
        /// <summary>
        /// Property that holds the runtime type name; JsonHelper.IsCustomType checks for this same
        /// key.
        /// </summary>
        public static string TypeNodeName = "$type";

        public override bool CanConvert(Type typeToConvert)
        {
            return typeof(IJsonSerializable).IsAssignableFrom(typeToConvert);
        }

        public override IJsonSerializable? Read(ref Utf8JsonReader reader, Type typeToConvert, JsonSerializerOptions options)
        {
            var node = JsonSerializer.Deserialize<System.Text.Json.Nodes.JsonNode>(JsonDocument.ParseValue(ref reader));
            var typeName = node[TypeNodeName]!.GetValue<string>();
            Type objType = TypeSearchUtil.FindTypeInLoadedAssemblies(typeName);
            if (objType == null || !typeof(IJsonSerializable).IsAssignableFrom(objType) || !typeToConvert.IsAssignableFrom(objType))
            {
                throw new JsonException($"Type '{typeName}' is not a valid '{typeToConvert}' type.");
            }

            IJsonSerializable obj = null;
            try
            {
                obj = (IJsonSerializable)Activator.CreateInstance(objType);
                obj.FromJsonNode(node);
            }
            catch (Exception ex)
            {
                throw ex;
            }

            return obj;
        }

        public override void Write(Utf8JsonWriter writer, IJsonSerializable obj, JsonSerializerOptions options)
        {
            JsonNode? jsonNode = obj.ToJsonNode();
            // Type.ToString gives forms such as Ns.Box`1[System.Int32] for generics, which
            // TypeSearchUtil parses back into a closed type.
            jsonNode[TypeNodeName] = obj.GetType().ToString();
            jsonNode.WriteTo(writer);
        }
    }
}
