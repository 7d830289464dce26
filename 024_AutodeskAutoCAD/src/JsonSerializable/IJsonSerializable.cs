/*
 * Contract for types that write themselves to JsonNode trees and rebuild from them.
 */
using System.Text.Json;
using System.Text.Json.Nodes;

namespace Autodesk.AutoCAD.JsonSerializable
{
    public interface IJsonSerializable
    {
        JsonNode ToJsonNode();
        void FromJsonNode(JsonNode jsonNode);
    }
}
