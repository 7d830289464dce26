/*
 * Tests round trips through JsonHelper. Each test serializes a value to a JsonNode and
 * deserializes it. Most tests reparse the JSON text first, so the reader works only from what was
 * written. The cases cover a custom IJsonSerializable, Type and MethodInfo values, names that
 * resolve to nothing, a DataTable and a Bitmap.
 */
using System;
using System.Data;
using System.Drawing;
using System.Reflection;
using System.Text.Json;
using System.Text.Json.Nodes;
using Autodesk.AutoCAD.JsonSerializable;
using Xunit;

namespace JsonSerializable.Tests
{
    /// <summary>
    /// Implements the interface by wrapping its one field in an object under "Value" and handing
    /// both directions to JsonHelper, so the field's own type goes through the same rules.
    /// </summary>
    public class Box<T> : IJsonSerializable
    {
        public T Value;
        public JsonNode ToJsonNode() => new JsonObject { ["Value"] = JsonHelper.SerializeToJson(Value) };
        public void FromJsonNode(JsonNode jsonNode) => Value = JsonHelper.DeserializeFromJson<T>(jsonNode["Value"]);
    }

    /// <summary>
    /// The interface-typed property can't be rebuilt from its declared type, and the Type and
    /// MethodInfo properties must be looked up again by name.
    /// </summary>
    public class Holder
    {
        public IJsonSerializable Item { get; set; }
        public Type Kind { get; set; }
        public MethodInfo Method { get; set; }
    }

    public class JsonHelperTests
    {
        [Fact]
        public void CustomTypesTypesAndMethodsRoundTrip()
        {
            var holder = new Holder { Item = new Box<int> { Value = 42 }, Kind = typeof(Holder), Method = typeof(JsonHelper).GetMethod("IsCustomType") };

            var node = JsonHelper.SerializeToJson(holder);
            Assert.True(JsonHelper.IsCustomType(node["Item"]));
            // A Type is written as an object whose "Data" member holds the full name, including
            // this test namespace.
            Assert.Equal("JsonSerializable.Tests.Holder", node["Kind"]["Data"].GetValue<string>());

            // Parsing the text again keeps the reader from reusing any node objects that
            // serialization built.
            var back = JsonHelper.DeserializeFromJson<Holder>(JsonNode.Parse(node.ToJsonString()));
            Assert.Equal(42, Assert.IsType<Box<int>>(back.Item).Value);
            Assert.Equal(typeof(Holder), back.Kind);
            Assert.Equal(typeof(JsonHelper).GetMethod("IsCustomType"), back.Method);
        }

        [Fact]
        public void GenericTypeRoundTrips()
        {
            var node = JsonHelper.SerializeToJson(typeof(Box<int>));

            Assert.Equal(typeof(Box<int>), JsonHelper.DeserializeFromJson<Type>(JsonNode.Parse(node.ToJsonString())));
        }

        [Fact]
        public void UnknownTypeNamesAreRefused()
        {
            // Each line reaches a different lookup: a type tag on an interface value, a Type name,
            // and a method name on a class that exists.
            Assert.Throws<JsonException>(() => JsonHelper.DeserializeFromJson<Holder>(JsonNode.Parse("{\"Item\":{\"$type\":\"No.Such.Type\"}}")));
            Assert.Throws<JsonException>(() => JsonHelper.DeserializeFromJson<Type>(JsonNode.Parse("{\"Data\":\"No.Such.Type\"}")));
            Assert.Throws<JsonException>(() => JsonHelper.DeserializeFromJson<MethodInfo>(JsonNode.Parse("{\"Name\":\"Nope\",\"ClassName\":\"System.Math\"}")));
        }

        [Fact]
        public void DataTableKeepsRowsAndEmptyName()
        {
            var table = new DataTable();
            table.Columns.Add("Name", typeof(string));
            table.Rows.Add("a");
            table.Rows.Add("b");

            var back = JsonHelper.DeserializeFromJson<DataTable>(JsonHelper.SerializeToJson(table));
            Assert.Equal("", back.TableName);
            Assert.Equal(new object[] { "a", "b" }, new[] { back.Rows[0][0], back.Rows[1][0] });
        }

        [Fact]
        public void BitmapTravelsAsPng()
        {
            var bmp = new Bitmap(3, 2);
            bmp.SetPixel(1, 1, Color.FromArgb(255, 10, 20, 30));

            var back = JsonHelper.DeserializeFromJson<Bitmap>(JsonHelper.SerializeToJson(bmp));
            Assert.Equal(new Size(3, 2), back.Size);
            // ToArgb compares only the colour value, whereas Color equality also compares how the
            // Color was made.
            Assert.Equal(Color.FromArgb(255, 10, 20, 30).ToArgb(), back.GetPixel(1, 1).ToArgb());
        }
    }
}
