// Stand-in for the CAD system: the drawing database. It holds the system variables in a table that
// starts from the usual defaults, and the objects by handle (model space and its entities). Its
// drawing file is a plain text form that can be written by hand:
//   ; comment
//   SYSVAR <name> <value>
//   IMAGE <handle> <name>       a raster image in model space (handle in hexadecimal)
using System;
using System.Collections.Generic;
using System.Globalization;
using System.IO;
using System.Linq;

namespace Autodesk.AutoCAD.DatabaseServices
{
    public sealed class Database
    {
        /// <summary>The usual defaults; a variable's type is the type of its default.</summary>
        private static readonly Dictionary<string, object> Defaults = new Dictionary<string, object>(StringComparer.OrdinalIgnoreCase)
        {
            { "VTENABLE", (short)3 },
            { "VTDURATION", (short)750 },
            { "VTFPS", 7.0 },
        };

        private readonly Dictionary<string, object> systemVariables = new Dictionary<string, object>(Defaults, StringComparer.OrdinalIgnoreCase);

        private readonly SortedDictionary<long, DBObject> objects = new SortedDictionary<long, DBObject>();
        private readonly BlockTableRecord modelSpace;

        internal Database()
        {
            modelSpace = (BlockTableRecord)Add(new BlockTableRecord(), 0x1F);
        }

        /// <summary>The space that commands work in: model space.</summary>
        public ObjectId CurrentSpaceId => modelSpace.ObjectId;

        internal DBObject GetObject(ObjectId id)
        {
            DBObject obj;
            if (id.Database != this || !objects.TryGetValue(id.Handle, out obj))
                throw new InvalidOperationException("eInvalidObjectId " + id);
            return obj;
        }

        private DBObject Add(DBObject obj, long handle)
        {
            if (objects.ContainsKey(handle))
                throw new InvalidOperationException("Duplicate handle " + handle.ToString("X"));
            obj.ObjectId = new ObjectId(this, handle);
            objects.Add(handle, obj);
            if (obj is Entity)
                modelSpace.Entities.Add(obj.ObjectId);
            return obj;
        }

        internal object GetSystemVariable(string name)
        {
            object value;
            if (!systemVariables.TryGetValue(name, out value))
                throw new ArgumentException("Unknown system variable: " + name);
            return value;
        }

        internal void SetSystemVariable(string name, object value)
        {
            object current = GetSystemVariable(name);
            systemVariables[name] = Convert.ChangeType(value, current.GetType(), CultureInfo.InvariantCulture);
        }

        internal static Database Read(string path)
        {
            var db = new Database();
            int lineNo = 0;
            foreach (string raw in File.ReadAllLines(path))
            {
                lineNo++;
                string line = raw.Trim();
                if (line.Length == 0 || line.StartsWith(";"))
                    continue;
                string[] parts = line.Split(new[] { ' ', '\t' }, 3, StringSplitOptions.RemoveEmptyEntries);
                if (parts.Length == 3 && parts[0].Equals("SYSVAR", StringComparison.OrdinalIgnoreCase))
                    db.SetSystemVariable(parts[1], parts[2].Trim());
                else if (parts.Length == 3 && parts[0].Equals("IMAGE", StringComparison.OrdinalIgnoreCase))
                    db.Add(new RasterImage { Name = parts[2].Trim() }, long.Parse(parts[1], NumberStyles.HexNumber));
                else
                    throw new FormatException(path + "(" + lineNo + "): expected SYSVAR <name> <value> or IMAGE <handle> <name>");
            }
            return db;
        }

        internal void Write(string path)
        {
            using (var w = new StreamWriter(path))
            {
                w.WriteLine("; CadHost drawing");
                foreach (var pair in systemVariables)
                    w.WriteLine("SYSVAR " + pair.Key + " " + Convert.ToString(pair.Value, CultureInfo.InvariantCulture));
                foreach (var image in objects.Values.OfType<RasterImage>())
                    w.WriteLine("IMAGE " + image.ObjectId.Handle.ToString("X") + " " + image.Name);
            }
        }
    }
}
