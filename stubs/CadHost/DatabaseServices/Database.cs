// Stand-in for the CAD system: the drawing database. It holds the system variables in a table that
// starts from the usual defaults, and the objects by handle: the block table (model space and the
// block definitions, with their entities), the regapp table, and each object's xdata. Its drawing
// file is a plain text form that can be written by hand, one record a line (handles in hexadecimal):
//   ; comment
//   SYSVAR <name> <value>                    a system variable (COLORTHEME: the application's)
//   IMAGE <handle> <name>                    a raster image in model space
//   REGAPP <name>                            an application registered for xdata
//   BLOCK <handle> <name> [XREF]             a block definition; XREF marks one from an external reference
//   INSERT <handle> <block> <x,y,z> [<rotation degrees> [<normal x,y,z> [<in block>]]]
//                                            a block reference, in model space or in the named block
//   SOLID <handle> <in block> <colour r,g,b or -> <min x,y,z> <max x,y,z> <shape>
//                                            a 3D solid (its extents and the shapes it was made from)
//   ATTDEF <handle> <in block> <tag>         an attribute definition in a block definition
//   XDATA <handle> <code> <value>            one xdata value of the object, in order; code 1001 starts
//                                            an application's group, 1000 is a string
//   MLSTYLE, MLELEMENT, MLINE                multiline styles and multilines (see MlineStyle and Mline);
//                                            a style named STANDARD takes the place of the default one
//   LINE, CIRCLE                             lines and circles in model space (see Line and Circle)
//   ATTRIB <insert handle> <tag> <value>     the value of an attribute of a block reference
//   DATALINK, TABLE, CELL, CELLLINK          data links and tables (see DataLink and Table)
using System;
using System.Collections.Generic;
using System.Globalization;
using System.IO;
using System.Linq;
using Autodesk.AutoCAD.Geometry;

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
            { "INSUNITS", (short)1 },
            { "CMLSTYLE", "STANDARD" },
            { "BLOCKEDITOR", (short)0 },
            { "CVPORT", (short)2 },
        };

        private readonly Dictionary<string, object> systemVariables = new Dictionary<string, object>(Defaults, StringComparer.OrdinalIgnoreCase);

        private readonly SortedDictionary<long, DBObject> objects = new SortedDictionary<long, DBObject>();
        private readonly BlockTable blockTable = new BlockTable();
        private readonly RegAppTable regAppTable = new RegAppTable();
        private readonly BlockTableRecord modelSpace = new BlockTableRecord { Name = BlockTableRecord.ModelSpace };
        private readonly DBDictionary mlineStyles = new DBDictionary();
        private ObjectId cmlstyle;

        internal Database()
        {
            AddObject(blockTable, 1);
            AddObject(regAppTable, 9);
            blockTable.Enter(modelSpace, 0x1F);
            AddObject(mlineStyles, 0x17);
            EnterStyle(new MlineStyle { Name = "STANDARD", Elements = { { new MlineStyleElement(0.5, Colors.Color.FromColor(System.Drawing.Color.White)), false },
                { new MlineStyleElement(-0.5, Colors.Color.FromColor(System.Drawing.Color.White)), false } } }, 0x18);
            TransactionManager = new TransactionManager(this);
        }

        /// <summary>The full path of the drawing's file; "" for a drawing never saved.</summary>
        public string Filename { get; private set; } = "";

        public DataLinkManager DataLinkManager => new DataLinkManager(this);

        private ObjectId tableStyles;

        /// <summary>The table styles, with Standard (made when first asked for).</summary>
        public ObjectId TableStyleDictionaryId
        {
            get
            {
                if (tableStyles.IsNull)
                {
                    var dictionary = new DBDictionary();
                    tableStyles = AddObject(dictionary, 0);
                    dictionary.SetAt("Standard", new TableStyle());
                }
                return tableStyles;
            }
        }

        /// <summary>The current table style: Standard.</summary>
        public ObjectId Tablestyle => ((DBDictionary)GetObject(TableStyleDictionaryId)).GetAt("Standard");

        /// <summary>Model space is shown: the UCS is the world's.</summary>
        public bool TileMode => true;

        public Vector3d Ucsxdir => new Vector3d(1, 0, 0);

        public Vector3d Ucsydir => new Vector3d(0, 1, 0);

        public Vector3d Pucsxdir => Ucsxdir;

        public Vector3d Pucsydir => Ucsydir;

        /// <summary>The layer of the name, made when first asked for.</summary>
        internal ObjectId LayerFor(string name)
        {
            DBObject layer = objects.Values.FirstOrDefault(o => o is LayerTableRecord l && string.Equals(l.Name, name, StringComparison.OrdinalIgnoreCase));
            return layer?.ObjectId ?? AddObject(new LayerTableRecord { Name = name }, 0);
        }

        /// <summary>The space that commands work in: model space.</summary>
        public ObjectId CurrentSpaceId => modelSpace.ObjectId;

        public ObjectId BlockTableId => blockTable.ObjectId;

        public ObjectId RegAppTableId => regAppTable.ObjectId;

        public TransactionManager TransactionManager { get; }

        public ObjectId MLStyleDictionaryId => mlineStyles.ObjectId;

        /// <summary>The current multiline style (CMLSTYLE), set within the open transaction; one that is gone falls back to the style that CMLSTYLE names, or STANDARD.</summary>
        public ObjectId CmlstyleID
        {
            get
            {
                if (!mlineStyles.Any(e => e.Value == cmlstyle))
                    cmlstyle = mlineStyles.GetAt(mlineStyles.Contains((string)systemVariables["CMLSTYLE"]) ? (string)systemVariables["CMLSTYLE"] : "STANDARD");
                systemVariables["CMLSTYLE"] = mlineStyles.NameAt(cmlstyle);
                return cmlstyle;
            }
            set
            {
                ObjectId old = cmlstyle;
                object oldName = systemVariables["CMLSTYLE"];
                TransactionManager.TopTransaction?.AddUndo(() => { cmlstyle = old; systemVariables["CMLSTYLE"] = oldName; });
                systemVariables["CMLSTYLE"] = mlineStyles.NameAt(value);
                cmlstyle = value;
            }
        }

        /// <summary>Puts a style read from the file into the style dictionary, in place of one of the same name.</summary>
        private void EnterStyle(MlineStyle style, long handle)
        {
            if (mlineStyles.Contains(style.Name))
                RemoveObject(GetObject(mlineStyles.Remove(style.Name)));
            AddObject(style, handle);
            mlineStyles.SetAt(style.Name, style);
        }

        public UnitsValue Insunits => (UnitsValue)(short)GetSystemVariable("INSUNITS");

        internal IEnumerable<DBObject> Objects => objects.Values;

        internal bool HasRegApp(string name) => regAppTable.Has(name);

        /// <summary>The id of the object with the handle; an unknown handle throws eUnknownHandle.</summary>
        public ObjectId GetObjectId(bool createIfNotFound, Handle objHandle, int identifier)
        {
            if (!objects.ContainsKey(objHandle.Value))
                throw new Autodesk.AutoCAD.Runtime.Exception(Autodesk.AutoCAD.Runtime.ErrorStatus.UnknownHandle);
            return new ObjectId(this, objHandle.Value);
        }

        internal DBObject GetObject(ObjectId id)
        {
            DBObject obj;
            if (id.Database != this || !objects.TryGetValue(id.Handle.Value, out obj))
                throw new InvalidOperationException("eInvalidObjectId " + id);
            return obj;
        }

        /// <summary>Makes the object part of the drawing under the handle (0: the next free one).</summary>
        internal ObjectId AddObject(DBObject obj, long handle)
        {
            if (handle == 0)
                handle = Math.Max(0x100, objects.Count == 0 ? 0 : objects.Keys.Max() + 1);
            if (objects.ContainsKey(handle))
                throw new InvalidOperationException("Duplicate handle " + handle.ToString("X"));
            obj.ObjectId = new ObjectId(this, handle);
            objects.Add(handle, obj);
            return obj.ObjectId;
        }

        /// <summary>Takes a new object out again (an aborted transaction).</summary>
        internal void RemoveObject(DBObject obj)
        {
            objects.Remove(obj.ObjectId.Handle.Value);
            if (obj is Entity e && !e.OwnerId.IsNull && objects.TryGetValue(e.OwnerId.Handle.Value, out DBObject owner))
                ((BlockTableRecord)owner).Entities.Remove(obj.ObjectId);
        }

        private void AddEntity(Entity entity, long handle, string owner)
        {
            BlockTableRecord space = owner == null ? modelSpace : (BlockTableRecord)GetObject(blockTable[owner]);
            entity.OwnerId = space.ObjectId;
            space.Entities.Add(AddObject(entity, handle));
        }

        internal object GetSystemVariable(string name)
        {
            object value;
            if (!systemVariables.TryGetValue(name, out value))
                throw new ArgumentException("Unknown system variable: " + name);
            return value;
        }

        /// <summary>Sets a variable of the drawing, or one of the application (COLORTHEME) that its user interface binds to.</summary>
        internal void SetSystemVariable(string name, object value)
        {
            var application = Autodesk.AutoCAD.ApplicationServices.Application.UIBindings.SystemVariables[name];
            if (application != null)
            {
                application.Value = Convert.ChangeType(value, application.Value.GetType(), CultureInfo.InvariantCulture);
                return;
            }
            object current = GetSystemVariable(name);
            systemVariables[name] = Convert.ChangeType(value, current.GetType(), CultureInfo.InvariantCulture);
        }

        private static Point3d ReadPoint(string text)
        {
            if (!Point3d.TryParse(text, out Point3d p))
                throw new FormatException("not a point: " + text);
            return p;
        }

        private static long ReadHandle(string text) => long.Parse(text, NumberStyles.HexNumber);

        private static string Num(double d) => d.ToString("R", CultureInfo.InvariantCulture);

        private static string Pt(double x, double y, double z) => Num(x) + "," + Num(y) + "," + Num(z);

        internal static Database Read(string path)
        {
            var db = new Database { Filename = Path.GetFullPath(path) };
            var xdata = new Dictionary<DBObject, List<TypedValue>>();
            int lineNo = 0;
            foreach (string raw in File.ReadAllLines(path))
            {
                lineNo++;
                string line = raw.Trim();
                if (line.Length == 0 || line.StartsWith(";"))
                    continue;
                string[] parts = line.Split(new[] { ' ', '\t' }, StringSplitOptions.RemoveEmptyEntries);
                string kind = parts[0].ToUpperInvariant();
                try
                {
                    if (kind == "SYSVAR" && parts.Length >= 3)
                        db.SetSystemVariable(parts[1], line.Split(new[] { ' ', '\t' }, 3, StringSplitOptions.RemoveEmptyEntries)[2].Trim());
                    else if (kind == "IMAGE" && parts.Length >= 3)
                        db.AddEntity(new RasterImage { Name = line.Split(new[] { ' ', '\t' }, 3, StringSplitOptions.RemoveEmptyEntries)[2].Trim() }, ReadHandle(parts[1]), null);
                    else if (kind == "REGAPP" && parts.Length == 2)
                        db.regAppTable.Enter(new RegAppTableRecord { Name = parts[1] }, 0);
                    else if (kind == "BLOCK" && (parts.Length == 3 || parts.Length == 4 && parts[3].Equals("XREF", StringComparison.OrdinalIgnoreCase)))
                        db.blockTable.Enter(new BlockTableRecord { Name = parts[2], IsFromExternalReference = parts.Length == 4 }, ReadHandle(parts[1]));
                    else if (kind == "INSERT" && parts.Length >= 4 && parts.Length <= 7)
                    {
                        var r = new BlockReference(ReadPoint(parts[3]), db.blockTable[parts[2]]);
                        if (parts.Length > 4)
                            r.Rotation = double.Parse(parts[4], CultureInfo.InvariantCulture) * Math.PI / 180;
                        if (parts.Length > 5)
                        {
                            Point3d n = ReadPoint(parts[5]);
                            r.Normal = new Vector3d(n.X, n.Y, n.Z).GetNormal();
                        }
                        db.AddEntity(r, ReadHandle(parts[1]), parts.Length > 6 ? parts[6] : null);
                    }
                    else if (kind == "SOLID" && parts.Length >= 7)
                    {
                        var s = new Solid3d { Min = ReadPoint(parts[4]), Max = ReadPoint(parts[5]), Shape = string.Join(" ", parts.Skip(6)) };
                        if (parts[3] != "-")
                        {
                            int[] c = parts[3].Split(',').Select(int.Parse).ToArray();
                            s.Color = Autodesk.AutoCAD.Colors.Color.FromColor(System.Drawing.Color.FromArgb(c[0], c[1], c[2]));
                        }
                        db.AddEntity(s, ReadHandle(parts[1]), parts[2]);
                    }
                    else if (kind == "MLSTYLE" && parts.Length >= 6)
                        db.EnterStyle(MlineStyle.FromRecord(line), ReadHandle(parts[1]));
                    else if (kind == "MLELEMENT" && parts.Length == 4)
                    {
                        int[] c = parts[3].Split(',').Select(int.Parse).ToArray();
                        ((MlineStyle)db.GetObject(new ObjectId(db, ReadHandle(parts[1])))).Elements.Add(new MlineStyleElement(double.Parse(parts[2], CultureInfo.InvariantCulture),
                            Autodesk.AutoCAD.Colors.Color.FromColor(System.Drawing.Color.FromArgb(c[0], c[1], c[2]))), false);
                    }
                    else if (kind == "MLINE" && parts.Length >= 5)
                    {
                        var m = new Mline { Style = db.GetObject(new ObjectId(db, ReadHandle(parts[2]))).ObjectId };
                        m.Vertices.AddRange(parts.Skip(3).Select(ReadPoint));
                        db.AddEntity(m, ReadHandle(parts[1]), null);
                    }
                    else if (kind == "LINE" && parts.Length == 5)
                        db.AddEntity(new Line { Layer = parts[2], StartPoint = ReadPoint(parts[3]), EndPoint = ReadPoint(parts[4]) }, ReadHandle(parts[1]), null);
                    else if (kind == "CIRCLE" && parts.Length == 5)
                        db.AddEntity(new Circle { Layer = parts[2], Center = ReadPoint(parts[3]), Radius = double.Parse(parts[4], CultureInfo.InvariantCulture) }, ReadHandle(parts[1]), null);
                    else if (kind == "ATTRIB" && parts.Length >= 3)
                        ((BlockReference)db.GetObject(new ObjectId(db, ReadHandle(parts[1])))).Attributes[parts[2].ToUpperInvariant()] =
                            parts.Length > 3 ? line.Split(new[] { ' ', '\t' }, 4, StringSplitOptions.RemoveEmptyEntries)[3] : "";
                    else if (kind == "DATALINK" && parts.Length >= 4)
                        db.AddObject(new DataLink { Name = parts[2], ConnectionString = line.Split(new[] { ' ', '\t' }, 4, StringSplitOptions.RemoveEmptyEntries)[3] }, ReadHandle(parts[1]));
                    else if (kind == "TABLE" && parts.Length == 6)
                    {
                        var t = new Table { Position = ReadPoint(parts[2]), TableStyle = db.Tablestyle };
                        t.SetSize(int.Parse(parts[3], CultureInfo.InvariantCulture), int.Parse(parts[4], CultureInfo.InvariantCulture));
                        db.AddEntity(t, ReadHandle(parts[1]), null);
                    }
                    else if ((kind == "CELL" || kind == "CELLLINK") && parts.Length >= 4)
                    {
                        var t = (Table)db.GetObject(new ObjectId(db, ReadHandle(parts[1])));
                        int row = int.Parse(parts[2], CultureInfo.InvariantCulture), column = int.Parse(parts[3], CultureInfo.InvariantCulture);
                        string value = parts.Length > 4 ? line.Split(new[] { ' ', '\t' }, 5, StringSplitOptions.RemoveEmptyEntries)[4] : "";
                        if (kind == "CELL")
                            t.SetText(row, column, value);
                        else
                            t.SetLink(row, column, new ObjectId(db, ReadHandle(value)));
                    }
                    else if (kind == "ATTDEF" && parts.Length == 4)
                        db.AddEntity(new AttributeDefinition { Tag = parts[3].ToUpperInvariant() }, ReadHandle(parts[1]), parts[2]);
                    else if (kind == "XDATA" && parts.Length >= 4)
                    {
                        DBObject obj = db.GetObject(new ObjectId(db, ReadHandle(parts[1])));
                        short code = short.Parse(parts[2], CultureInfo.InvariantCulture);
                        string value = line.Split(new[] { ' ', '\t' }, 4, StringSplitOptions.RemoveEmptyEntries)[3];
                        if (!xdata.ContainsKey(obj))
                            xdata[obj] = new List<TypedValue>();
                        xdata[obj].Add(new TypedValue(code, value));
                    }
                    else
                        throw new FormatException("unknown record");
                }
                catch (System.Exception ex) when (!(ex is IOException))
                {
                    throw new FormatException(path + "(" + lineNo + "): " + ex.Message + " - expected SYSVAR <name> <value>, IMAGE <handle> <name>, "
                        + "REGAPP <name>, BLOCK <handle> <name> [XREF], INSERT <handle> <block> <x,y,z> [<rotation> [<normal> [<in block>]]], "
                        + "SOLID <handle> <in block> <colour> <min> <max> <shape>, ATTDEF <handle> <in block> <tag>, XDATA <handle> <code> <value>, MLSTYLE, MLELEMENT, MLINE, "
                        + "LINE <handle> <layer> <start> <end>, CIRCLE <handle> <layer> <center> <radius>, ATTRIB <insert handle> <tag> <value>, "
                        + "DATALINK <handle> <name> <connection>, TABLE <handle> <position> <rows> <columns> <style>, CELL or CELLLINK <table handle> <row> <column> <text or link handle>");
                }
            }
            foreach (var pair in xdata)
                pair.Key.XData = new ResultBuffer(pair.Value.ToArray());
            return db;
        }

        internal void Write(string path)
        {
            using (var w = new StreamWriter(path))
            {
                w.WriteLine("; CadHost drawing");
                _ = CmlstyleID; // brings CMLSTYLE up to date with a renamed or removed style
                foreach (var pair in systemVariables)
                    w.WriteLine("SYSVAR " + pair.Key + " " + Convert.ToString(pair.Value, CultureInfo.InvariantCulture));
                foreach (ObjectId id in regAppTable)
                    w.WriteLine("REGAPP " + ((RegAppTableRecord)GetObject(id)).Name);
                var blocks = blockTable.Select(id => (BlockTableRecord)GetObject(id)).ToList();
                foreach (BlockTableRecord b in blocks.Where(b => b != modelSpace))
                    w.WriteLine("BLOCK " + b.ObjectId.Handle + " " + b.Name + (b.IsFromExternalReference ? " XREF" : ""));
                foreach (DBDictionaryEntry style in mlineStyles)
                    w.WriteLine(((MlineStyle)GetObject(style.Value)).ToRecords());
                foreach (DataLink link in objects.Values.OfType<DataLink>().Where(l => !l.IsErased))
                    w.WriteLine("DATALINK " + link.ObjectId.Handle + " " + link.Name.Replace(' ', '_') + " " + link.ConnectionString);
                foreach (BlockTableRecord b in blocks)
                    foreach (Entity e in b.Entities.Select(GetObject))
                    {
                        string owner = b == modelSpace ? null : b.Name;
                        if (e is RasterImage image)
                            w.WriteLine("IMAGE " + image.ObjectId.Handle + " " + image.Name);
                        else if (e is BlockReference r)
                            w.WriteLine("INSERT " + r.ObjectId.Handle + " " + r.Name + " " + Pt(r.Position.X, r.Position.Y, r.Position.Z) + " "
                                + Num(r.Rotation * 180 / Math.PI) + " " + Pt(r.Normal.X, r.Normal.Y, r.Normal.Z) + (owner == null ? "" : " " + owner));
                        else if (e is Mline m)
                            w.WriteLine(m.ToRecord());
                        else if (e is Solid3d s)
                            w.WriteLine("SOLID " + s.ObjectId.Handle + " " + b.Name + " " + (s.Color?.ToString() ?? "-") + " "
                                + Pt(s.Min.X, s.Min.Y, s.Min.Z) + " " + Pt(s.Max.X, s.Max.Y, s.Max.Z) + " " + s.Shape);
                        else if (e is AttributeDefinition a)
                            w.WriteLine(a.Write(b.Name));
                        else if (e is Line l)
                            w.WriteLine("LINE " + l.ObjectId.Handle + " " + l.Layer + " " + Pt(l.StartPoint.X, l.StartPoint.Y, l.StartPoint.Z) + " " + Pt(l.EndPoint.X, l.EndPoint.Y, l.EndPoint.Z));
                        else if (e is Circle c)
                            w.WriteLine("CIRCLE " + c.ObjectId.Handle + " " + c.Layer + " " + Pt(c.Center.X, c.Center.Y, c.Center.Z) + " " + Num(c.Radius));
                        else if (e is Table t && !t.IsErased)
                            foreach (string record in t.Records(((TableStyle)GetObject(t.TableStyle)).Name))
                                w.WriteLine(record);
                        if (e is BlockReference withAttributes)
                            foreach (var attribute in withAttributes.Attributes)
                                w.WriteLine("ATTRIB " + e.ObjectId.Handle + " " + attribute.Key + " " + attribute.Value);
                        foreach (TypedValue v in e.XData?.AsArray() ?? new TypedValue[0])
                            w.WriteLine("XDATA " + e.ObjectId.Handle + " " + v.TypeCode + " " + Convert.ToString(v.Value, CultureInfo.InvariantCulture));
                    }
            }
        }
    }
}
