/*
 * Converts Bitmap values to and from a JSON string of base64-encoded PNG bytes. Write always
 * encodes the image as PNG, so a bitmap that came from another format returns as a PNG-decoded
 * image after a round trip.
 */
using System;
using System.Drawing;
using System.Drawing.Imaging;
using System.IO;
using System.Text;
using System.Text.Json;
using System.Text.Json.Serialization;

namespace Autodesk.AutoCAD.JsonSerializable
{
    public class BitMapConverter : JsonConverter<Bitmap>
    {
        public override bool CanConvert(Type typeToConvert)
        {
            return typeof(Bitmap).IsAssignableFrom(typeToConvert);
        }

        public override Bitmap Read(ref Utf8JsonReader reader, Type typeToConvert, JsonSerializerOptions options)
        {
            MemoryStream ms = new MemoryStream(Convert.FromBase64String(reader.GetString()));
            // Builds a new Bitmap from the image decoded out of the in-memory stream.
            return new Bitmap(Bitmap.FromStream(ms));
        }

        public override void Write(Utf8JsonWriter writer, Bitmap obj, JsonSerializerOptions options)
        {
            using (MemoryStream ms = new MemoryStream())
            {
                obj.Save(ms, ImageFormat.Png);
                writer.WriteStringValue(Convert.ToBase64String(ms.ToArray()));
            }
        }
    }
}
