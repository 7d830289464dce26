/*
 * Stores a DataTable in JSON as its XML form, schema included, split across a JSON array of
 * strings. Write renders the XML with WriteXml and emits it in fixed-size pieces. Read joins the
 * pieces in array order and feeds the text to ReadXml. An empty table name is swapped for a
 * placeholder on the way out and cleared again on the way in.
 */
using System;
using System.Data;
using System.IO;
using System.Text;
using System.Text.Json;
using System.Text.Json.Serialization;

namespace Autodesk.AutoCAD.JsonSerializable
{
    public class DataTableConverter : JsonConverter<DataTable>
    {
        public override bool CanConvert(Type typeToConvert)
        {
            return typeof(DataTable).IsAssignableFrom(typeToConvert);
        }

        public override DataTable? Read(ref Utf8JsonReader reader, Type typeToConvert, JsonSerializerOptions options)
        {
            DataTable table = new DataTable();

            using (JsonDocument doc = JsonDocument.ParseValue(ref reader))
            {
                StringBuilder sb = new StringBuilder();

                JsonElement root = doc.RootElement;
                foreach (var jsonArrayItem in root.EnumerateArray()) 
                {
                    var item = jsonArrayItem.GetString();
                    sb.Append(item);
                }

                // The schema written by Write lets ReadXml recreate the columns as well as the
                // rows.
                using (StringReader sr = new StringReader(sb.ToString()))
                { 
                    table.ReadXml(sr);
                }

                // the ReadXml does not set TableName to EmptyString
                if (table.TableName == "$table_name$")
                {
                    table.TableName = string.Empty;
                }
            }

            return table;
        }

        public override void Write(Utf8JsonWriter writer, DataTable obj, JsonSerializerOptions options)
        {
            using (StringWriter stringWriter = new StringWriter())
            {
                // hack: WriteXml always write the TableName, so we need to use a special tag if TableName is empty
                if (string.IsNullOrEmpty(obj.TableName))
                {
                    obj.TableName = "$table_name$";
                }

                obj.WriteXml(stringWriter, XmlWriteMode.WriteSchema);

                string outXml = stringWriter.ToString();

                // Each piece holds at most 131,072,000 characters. For example, 300,000,000
                // characters gives Ceiling(2.29) = 3 pieces of 131,072,000, 131,072,000 and
                // 37,856,000.
                int chunkSize = 128 * 1024 * 1000;
                int chunkCount = (int)Math.Ceiling((double)outXml.Length / chunkSize);
                writer.WriteStartArray();

                for (int i = 1; i <= chunkCount; i++)
                {
                    // Starts at offset (i - 1) * chunkSize with its length capped by what remains,
                    // so only the last piece can be shorter.
                    string chunk = outXml.Substring((i - 1) * chunkSize, Math.Min(chunkSize, outXml.Length - (i - 1) * chunkSize));
                    writer.WriteStringValue(chunk);
                }

                writer.WriteEndArray();
            }
        }
    }
}
