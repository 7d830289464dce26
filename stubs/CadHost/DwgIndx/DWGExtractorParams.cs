// Stand-in for the CAD system's drawing-indexing runtime: the extractor's settings, JSON
// {"isDebuggingCoreConsole": bool, "isRunningDWFToF2D": bool} in UTF-8 or UTF-16; both false by default.
using System;
using System.Collections.Generic;
using System.IO;
using System.Text;
using System.Web.Script.Serialization;

namespace Autodesk.AutoCAD.DwgIndx
{
    public class DWGExtractorParams
    {
        public bool IsDebuggingCoreConsole { get; private set; }

        public bool IsRunningDWFToF2D { get; private set; }

        public static DWGExtractorParams ReadStream(Stream stream)
        {
            byte[] bytes;
            using (var ms = new MemoryStream())
            {
                stream.CopyTo(ms);
                bytes = ms.ToArray();
            }
            // UTF-16 text has a zero byte after its first (ASCII) character.
            string text = bytes.Length > 1 && bytes[1] == 0 ? Encoding.Unicode.GetString(bytes) : Encoding.UTF8.GetString(bytes);
            var values = new JavaScriptSerializer().DeserializeObject(text.TrimStart('\uFEFF')) as Dictionary<string, object>
                ?? throw new InvalidDataException("The extractor settings are not a JSON object.");
            var result = new DWGExtractorParams();
            if (values.TryGetValue("isDebuggingCoreConsole", out object debugging))
                result.IsDebuggingCoreConsole = Convert.ToBoolean(debugging);
            if (values.TryGetValue("isRunningDWFToF2D", out object running))
                result.IsRunningDWFToF2D = Convert.ToBoolean(running);
            return result;
        }
    }
}
