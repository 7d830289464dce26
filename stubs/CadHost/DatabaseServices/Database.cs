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
//   LAYER <handle> <name> [OFF] [FROZEN] [LOCKED] [HIDDEN]
//                                            a layer (layer "0" is always there; a record of that name sets it)
//   LINE <handle> <in block> <start x,y,z> <end x,y,z>
//                                            a line, in model space (*Model_Space), paper space (*Paper_Space) or a block
//   PROPS <handle> <layer> [<colour> [<linetype> [<lineweight> [<transparency>]]]]
//                                            an entity's layer and own properties: colour BYLAYER, BYBLOCK, an index
//                                            or r,g,b; linetype BYLAYER, BYBLOCK or CONTINUOUS; lineweight -1 (by
//                                            layer), -2 (by block) or hundredths of a millimetre; transparency
//                                            BYLAYER, BYBLOCK or an alpha value
//   VIEWPORT <handle> <number> <centre x,y,z> <view centre x,y> <view target x,y,z> <scale> [<twist degrees>] [OFF] [FROZEN=<layer>,...]
//                                            a viewport of the paper layout (Layout1); number 1 is the paper space view
//   XREF <block> <path>                      the file that an external reference block comes from
//   DWGVAR <dictionary> <key> <value>        a drawing variable that a plug-in keeps in a named dictionary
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
            { "CLAYER", "0" },
            { "CTAB", "Model" },
            { "TILEMODE", (short)1 },
            { "CVPORT", (short)2 },
            { "BLOCKEDITOR", (short)0 },
            { "FULLOPEN", (short)1 },
            { "REFEDITNAME", "" },
            { "LAYLOCKFADECTL", (short)50 },
            { "LAYOUTREGENCTL", (short)2 },
            { "SETBYLAYERMODE", (short)255 },
            { "PSTYLEMODE", (short)1 },
            { "CMDDIA", (short)1 },
            { "CECOLOR", "BYLAYER" },
            { "INTERFERECOLOR", "1" },
            { "INTERFEREOBJVS", "Realistic" },
            { "INTERFEREVPVS", "3D Wireframe" },
            { "VSCURRENT", "2D Wireframe" },
            { "GRIPS", (short)2 },
            { "GTAUTO", (short)1 },
            { "LASTPOINT", Point3d.Origin },
        };

        private readonly Dictionary<string, object> systemVariables = new Dictionary<string, object>(Defaults, StringComparer.OrdinalIgnoreCase);

        /// <summary>The host's own variables, the same for every drawing (kept in its settings, not in the drawing file).</summary>
        private static readonly Dictionary<string, object> HostVariables = new Dictionary<string, object>(StringComparer.OrdinalIgnoreCase)
        {
            { "SDI", (short)0 },
            { "AUDITCTL", (short)0 },
            { "ISAVEBAK", (short)1 },
            { "FILEDIA", (short)1 },
            // The action recorder's folder of macros (the folder "Actions" beside the host) and its settings.
            { "ACTRECPATH", System.IO.Path.Combine(AppDomain.CurrentDomain.BaseDirectory, "Actions") },
            { "ACTUI", (short)6 },
        };

        private readonly SortedDictionary<long, DBObject> objects = new SortedDictionary<long, DBObject>();
        private readonly BlockTable blockTable = new BlockTable();
        private readonly RegAppTable regAppTable = new RegAppTable();
        private readonly BlockTableRecord modelSpace = new BlockTableRecord { Name = BlockTableRecord.ModelSpace };
        private readonly DBDictionary mlineStyles = new DBDictionary();
        private ObjectId cmlstyle;
        private readonly LayerTable layerTable = new LayerTable();
        private readonly LinetypeTable linetypeTable = new LinetypeTable();
        private readonly BlockTableRecord paperSpace = new BlockTableRecord { Name = BlockTableRecord.PaperSpace };
        private readonly Layout[] layouts = { new Layout { LayoutName = "Model" }, new Layout { LayoutName = "Layout1" } };

        internal Database()
        {
            AddObject(blockTable, 1);
            AddObject(regAppTable, 9);
            blockTable.Enter(modelSpace, 0x1F);
            AddObject(mlineStyles, 0x17);
            EnterStyle(new MlineStyle { Name = "STANDARD", Elements = { { new MlineStyleElement(0.5, Colors.Color.FromColor(System.Drawing.Color.White)), false },
                { new MlineStyleElement(-0.5, Colors.Color.FromColor(System.Drawing.Color.White)), false } } }, 0x18);
            TransactionManager = new TransactionManager(this);
            AddObject(layerTable, 2);
            layerTable.Enter(new LayerTableRecord { Name = "0" }, 3);
            AddObject(linetypeTable, 4);
            linetypeTable.Enter(new LinetypeTableRecord { Name = "ByBlock" }, 5);
            linetypeTable.Enter(new LinetypeTableRecord { Name = "ByLayer" }, 6);
            linetypeTable.Enter(new LinetypeTableRecord { Name = "Continuous" }, 7);
            blockTable.Enter(paperSpace, 8);
            layouts[0].BlockTableRecordId = modelSpace.ObjectId;
            layouts[1].BlockTableRecordId = paperSpace.ObjectId;
            AddObject(layouts[0], 0xA);
            AddObject(layouts[1], 0xB);
            AddObject(LayerStatesDictionary, 0xC);
            LayerStateManager = new LayerStateManager(this);
            AddObject(new DBVisualStyle { Name = "2D Wireframe" }, 0xD);
            AddObject(new DBVisualStyle { Name = "3D Wireframe", Is3d = true }, 0xE);
            AddObject(new DBVisualStyle { Name = "Realistic", Is3d = true }, 0xF);
        }

        internal IEnumerable<DBVisualStyle> VisualStyles => objects.Values.OfType<DBVisualStyle>();

        public System.Collections.Generic.List<string> GetVisualStyleList() => VisualStyles.Select(v => v.Name).ToList();

        private ObjectId VisualStyle(string name) => VisualStyles.First(v => v.Name.Equals(name, StringComparison.OrdinalIgnoreCase)).ObjectId;

        /// <summary>The visual style of interference objects (INTERFEREOBJVS).</summary>
        public ObjectId Interfereobjvs
        {
            get { return VisualStyle((string)GetSystemVariable("INTERFEREOBJVS")); }
            set { SetSystemVariable("INTERFEREOBJVS", ((DBVisualStyle)GetObject(value)).Name); }
        }

        /// <summary>The viewport's visual style during an interference check (INTERFEREVPVS).</summary>
        public ObjectId Interferevpvs
        {
            get { return VisualStyle((string)GetSystemVariable("INTERFEREVPVS")); }
            set { SetSystemVariable("INTERFEREVPVS", ((DBVisualStyle)GetObject(value)).Name); }
        }

        /// <summary>The colour of interference objects (INTERFERECOLOR).</summary>
        public Autodesk.AutoCAD.Colors.Color Interferecolor
        {
            get { return Autodesk.AutoCAD.Colors.Color.Parse((string)GetSystemVariable("INTERFERECOLOR")); }
            set { SetSystemVariable("INTERFERECOLOR", value.ToString()); }
        }

        /// <summary>The colour of new objects (CECOLOR).</summary>
        public Autodesk.AutoCAD.Colors.Color Cecolor
        {
            get { return Autodesk.AutoCAD.Colors.Color.Parse((string)GetSystemVariable("CECOLOR")); }
            set { SetSystemVariable("CECOLOR", value.ToString()); }
        }

        /// <summary>Copies the entities into the owner block (of this drawing); the mapping gets each copy.</summary>
        public void DeepCloneObjects(ObjectIdCollection identifiers, ObjectId id, IdMapping mapping, bool deferTranslation)
        {
            var owner = (BlockTableRecord)GetObject(id);
            foreach (ObjectId source in identifiers)
            {
                var copy = (Entity)((Entity)source.Database.GetObject(source)).Clone();
                if (copy.LayerId.Database != this)
                    copy.LayerId = LayerZero;
                mapping.Add(new IdPair(source, owner.AppendEntity(copy), true));
            }
        }

        /// <summary>Copies entities of another drawing (an external reference's) into the owner block.</summary>
        public void WblockCloneObjects(ObjectIdCollection identifiers, ObjectId id, IdMapping mapping, DuplicateRecordCloning cloning, bool deferTranslation)
        {
            DeepCloneObjects(identifiers, id, mapping, deferTranslation);
        }

        /// <summary>External references' symbols keep their own names here: nothing to restore.</summary>
        public void RestoreOriginalXrefSymbols()
        {
        }

        public void RestoreForwardingXrefSymbols()
        {
        }

        public ObjectId LayerTableId => layerTable.ObjectId;

        public ObjectId LinetypeTableId => linetypeTable.ObjectId;

        internal ObjectId LayerZero => layerTable["0"];

        internal IEnumerable<LayerTableRecord> Layers => layerTable.Select(id => (LayerTableRecord)GetObject(id)).Where(l => !l.IsErased);

        internal IEnumerable<Layout> Layouts => layouts;

        internal DBDictionary LayerStatesDictionary { get; } = new DBDictionary();

        public LayerStateManager LayerStateManager { get; }

        public ObjectId ByLayerLinetype => linetypeTable["ByLayer"];

        public ObjectId ByBlockLinetype => linetypeTable["ByBlock"];

        /// <summary>The current layer (CLAYER).</summary>
        public ObjectId Clayer
        {
            get { return layerTable[(string)GetSystemVariable("CLAYER")]; }
            set { SetSystemVariable("CLAYER", ((LayerTableRecord)GetObject(value)).Name); }
        }

        /// <summary>True while the model tab is current (TILEMODE 1).</summary>
        public bool TileMode
        {
            get { return (short)GetSystemVariable("TILEMODE") == 1; }
            set { LayoutManager.Current.CurrentLayout = value ? "Model" : "Layout1"; }
        }

        /// <summary>True for colour-dependent plot styles (PSTYLEMODE 1), false for named ones.</summary>
        public bool PlotStyleMode => (short)GetSystemVariable("PSTYLEMODE") == 1;

        /// <summary>The viewports of the paper layout (number 1 first).</summary>
        public ObjectIdCollection GetViewports(bool bGetPaperspaceVports) => layouts[1].GetViewports();

        /// <summary>The space that commands work in: model space, or paper space while the paper layout's own view is current.</summary>
        public ObjectId CurrentSpaceId => !TileMode && (short)GetSystemVariable("CVPORT") == 1 ? paperSpace.ObjectId : modelSpace.ObjectId;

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
            if (!systemVariables.TryGetValue(name, out value) && !HostVariables.TryGetValue(name, out value))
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
            (HostVariables.ContainsKey(name) ? HostVariables : systemVariables)[name] = Convert.ChangeType(value, current.GetType(), CultureInfo.InvariantCulture);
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

        /// <summary>Reads the drawing file; with an audit list (recover), a line that can't be read is left out and
        /// noted there, and only a file with nothing that can be read fails.</summary>
        internal static Database Read(string path, List<string> audit = null, Database into = null)
        {
            var db = into ?? new Database();
            db.Filename = Path.GetFullPath(path);
            int readLines = 0, allLines = 0;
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
                allLines++;
                try
                {
                    if (kind == "SYSVAR" && parts.Length >= 2)
                        db.SetSystemVariable(parts[1], parts.Length == 2 ? "" : line.Split(new[] { ' ', '\t' }, 3, StringSplitOptions.RemoveEmptyEntries)[2].Trim());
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
                        s.Color = Autodesk.AutoCAD.Colors.Color.Parse(parts[3]);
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
                    else if (kind == "ATTDEF" && parts.Length == 4)
                        db.AddEntity(new AttributeDefinition { Tag = parts[3].ToUpperInvariant() }, ReadHandle(parts[1]), parts[2]);
                    else if (kind == "LAYER" && parts.Length >= 3)
                    {
                        var l = db.layerTable.Has(parts[2]) ? (LayerTableRecord)db.GetObject(db.layerTable[parts[2]]) : new LayerTableRecord { Name = parts[2] };
                        var flags = new HashSet<string>(parts.Skip(3), StringComparer.OrdinalIgnoreCase);
                        l.IsOff = flags.Remove("OFF");
                        l.IsFrozen = flags.Remove("FROZEN");
                        l.IsLocked = flags.Remove("LOCKED");
                        l.IsHidden = flags.Remove("HIDDEN");
                        if (flags.Count > 0)
                            throw new FormatException("unknown layer flag " + flags.First());
                        if (l.ObjectId.IsNull)
                            db.layerTable.Enter(l, ReadHandle(parts[1]));
                    }
                    else if (kind == "LINE" && parts.Length == 5)
                        db.AddEntity(new Line(ReadPoint(parts[3]), ReadPoint(parts[4])), ReadHandle(parts[1]), parts[2]);
                    else if (kind == "PROPS" && parts.Length >= 3 && parts.Length <= 7)
                    {
                        var e = (Entity)db.GetObject(new ObjectId(db, ReadHandle(parts[1])));
                        e.LayerId = db.layerTable[parts[2]];
                        if (parts.Length > 3)
                            e.Color = Autodesk.AutoCAD.Colors.Color.Parse(parts[3]);
                        if (parts.Length > 4)
                            e.LinetypeId = db.linetypeTable[parts[4]];
                        if (parts.Length > 5)
                            e.LineWeight = (LineWeight)int.Parse(parts[5], CultureInfo.InvariantCulture);
                        if (parts.Length > 6)
                            e.Transparency = parts[6].Equals("BYLAYER", StringComparison.OrdinalIgnoreCase) ? new Autodesk.AutoCAD.Colors.Transparency(Autodesk.AutoCAD.Colors.TransparencyMethod.ByLayer)
                                : parts[6].Equals("BYBLOCK", StringComparison.OrdinalIgnoreCase) ? new Autodesk.AutoCAD.Colors.Transparency(Autodesk.AutoCAD.Colors.TransparencyMethod.ByBlock)
                                : new Autodesk.AutoCAD.Colors.Transparency(byte.Parse(parts[6], CultureInfo.InvariantCulture));
                    }
                    else if (kind == "VIEWPORT" && parts.Length >= 8)
                    {
                        Point3d vc = ReadPoint(parts[4]);
                        var v = new Viewport
                        {
                            Number = int.Parse(parts[2], CultureInfo.InvariantCulture), CenterPoint = ReadPoint(parts[3]), ViewCenter = new Point2d(vc.X, vc.Y),
                            ViewTarget = ReadPoint(parts[5]), CustomScale = double.Parse(parts[6], CultureInfo.InvariantCulture),
                            TwistAngle = double.Parse(parts[7], CultureInfo.InvariantCulture) * Math.PI / 180,
                        };
                        foreach (string flag in parts.Skip(8))
                        {
                            if (flag.Equals("OFF", StringComparison.OrdinalIgnoreCase))
                                v.On = false;
                            else if (flag.StartsWith("FROZEN=", StringComparison.OrdinalIgnoreCase))
                                v.FreezeLayersInViewport(flag.Substring(7).Split(',').Select(n => db.layerTable[n]).ToArray().GetEnumerator());
                            else
                                throw new FormatException("unknown viewport flag " + flag);
                        }
                        db.AddEntity(v, ReadHandle(parts[1]), BlockTableRecord.PaperSpace);
                    }
                    else if (kind == "XREF" && parts.Length >= 3)
                        ((BlockTableRecord)db.GetObject(db.blockTable[parts[1]])).PathName = line.Split(new[] { ' ', '\t' }, 3, StringSplitOptions.RemoveEmptyEntries)[2].Trim();
                    else if (kind == "DWGVAR" && parts.Length == 4)
                        db.DwgVars[parts[1] + "/" + parts[2]] = parts[3];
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
                    if (audit != null)
                    {
                        audit.Add("Line " + lineNo + ": " + line + " - " + ex.Message + ": left out");
                        continue;
                    }
                    throw new FormatException(path + "(" + lineNo + "): " + ex.Message + " - expected SYSVAR <name> <value>, IMAGE <handle> <name>, "
                        + "REGAPP <name>, BLOCK <handle> <name> [XREF], INSERT <handle> <block> <x,y,z> [<rotation> [<normal> [<in block>]]], "
                        + "SOLID <handle> <in block> <colour> <min> <max> <shape>, ATTDEF <handle> <in block> <tag>, XDATA <handle> <code> <value>, MLSTYLE, MLELEMENT, MLINE, "
                        + "LAYER, LINE, PROPS, VIEWPORT, XREF or DWGVAR <dictionary> <key> <value>");
                }
            }
            foreach (var pair in xdata)
                pair.Key.XData = new ResultBuffer(pair.Value.ToArray());
            if (audit != null && allLines > 0 && audit.Count == allLines)
                throw new FormatException(path + ": nothing in it can be read");
            return db;
        }

        /// <summary>The drawing variables that plug-ins keep in named dictionaries, as "dictionary/key".</summary>
        internal Dictionary<string, string> DwgVars { get; } = new Dictionary<string, string>(StringComparer.OrdinalIgnoreCase);

        /// <summary>A database without a document, to read a drawing file into (ReadDwgFile).</summary>
        public Database(bool buildDefaultDrawing, bool noDocument)
            : this()
        {
        }

        public void ReadDwgFile(string fileName, FileShare shareOption, bool allowCPConversion, string password)
        {
            Read(fileName, null, this);
        }

        /// <summary>The file the drawing was read from or last saved to.</summary>
        public string Filename { get; private set; } = "";

        /// <summary>Writes the drawing to the file; with ISAVEBAK 1 a file that is there is kept as .bak first.</summary>
        public void SaveAs(string fileName, bool bBakAndRename, DwgVersion version, object security)
        {
            if ((short)GetSystemVariable("ISAVEBAK") == 1 && File.Exists(fileName))
                File.Copy(fileName, Path.ChangeExtension(fileName, ".bak"), true);
            Write(fileName);
            Filename = Path.GetFullPath(fileName);
        }

        /// <summary>The drawing (node 0) and its external reference blocks.</summary>
        public XrefGraph GetHostDwgXrefGraph(bool includeGhosts)
        {
            var nodes = new List<XrefGraphNode> { new XrefGraphNode(Path.GetFileNameWithoutExtension(Filename), ObjectId.Null) };
            foreach (BlockTableRecord b in blockTable.Select(id => (BlockTableRecord)GetObject(id)).Where(b => b.IsFromExternalReference && !b.IsErased))
                nodes.Add(new XrefGraphNode(b.Name, b.ObjectId));
            return new XrefGraph(nodes);
        }

        internal void Write(string path)
        {
            using (var w = new StreamWriter(path))
            {
                w.WriteLine("; CadHost drawing");
                _ = CmlstyleID; // brings CMLSTYLE up to date with a renamed or removed style
                foreach (var pair in systemVariables)
                    w.WriteLine("SYSVAR " + pair.Key + " " + Convert.ToString(pair.Value, CultureInfo.InvariantCulture));
                foreach (var pair in DwgVars)
                    w.WriteLine("DWGVAR " + pair.Key.Replace("/", " ") + " " + pair.Value);
                foreach (ObjectId id in regAppTable)
                    w.WriteLine("REGAPP " + ((RegAppTableRecord)GetObject(id)).Name);
                foreach (LayerTableRecord l in Layers)
                    w.WriteLine("LAYER " + l.ObjectId.Handle + " " + l.Name + (l.IsOff ? " OFF" : "") + (l.IsFrozen ? " FROZEN" : "") + (l.IsLocked ? " LOCKED" : "") + (l.IsHidden ? " HIDDEN" : ""));
                var blocks = blockTable.Select(id => (BlockTableRecord)GetObject(id)).ToList();
                foreach (BlockTableRecord b in blocks.Where(b => b != modelSpace && b != paperSpace && !b.IsErased))
                    w.WriteLine("BLOCK " + b.ObjectId.Handle + " " + b.Name + (b.IsFromExternalReference ? " XREF" : ""));
                foreach (BlockTableRecord b in blocks.Where(b => b.PathName != null && !b.IsErased))
                    w.WriteLine("XREF " + b.Name + " " + b.PathName);
                foreach (DBDictionaryEntry style in mlineStyles)
                    w.WriteLine(((MlineStyle)GetObject(style.Value)).ToRecords());
                foreach (BlockTableRecord b in blocks)
                    foreach (Entity e in b.Entities.Select(GetObject).Where(e => !e.IsErased))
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
                            w.WriteLine("SOLID " + s.ObjectId.Handle + " " + b.Name + " " + (s.Color.IsByLayer ? "-" : s.Color.ToString()) + " "
                                + Pt(s.Min.X, s.Min.Y, s.Min.Z) + " " + Pt(s.Max.X, s.Max.Y, s.Max.Z) + " " + s.Shape);
                        else if (e is AttributeDefinition a)
                            w.WriteLine(a.Write(b.Name));
                        else if (e is Line line)
                            w.WriteLine("LINE " + line.ObjectId.Handle + " " + b.Name + " " + Pt(line.StartPoint.X, line.StartPoint.Y, line.StartPoint.Z) + " " + Pt(line.EndPoint.X, line.EndPoint.Y, line.EndPoint.Z));
                        else if (e is Viewport v)
                            w.WriteLine("VIEWPORT " + v.ObjectId.Handle + " " + v.Number + " " + Pt(v.CenterPoint.X, v.CenterPoint.Y, v.CenterPoint.Z) + " " + Num(v.ViewCenter.X) + "," + Num(v.ViewCenter.Y)
                                + " " + Pt(v.ViewTarget.X, v.ViewTarget.Y, v.ViewTarget.Z) + " " + Num(v.CustomScale) + " " + Num(v.TwistAngle * 180 / Math.PI) + (v.On ? "" : " OFF")
                                + (v.FrozenLayers.Any() ? " FROZEN=" + string.Join(",", v.FrozenLayers.Select(id => ((LayerTableRecord)GetObject(id)).Name)) : ""));
                        string props = e.Layer + " " + e.Color + " " + e.Linetype.ToUpperInvariant() + " " + (int)e.LineWeight + " "
                            + (e.Transparency.IsByLayer ? "BYLAYER" : e.Transparency.IsByBlock ? "BYBLOCK" : e.Transparency.Alpha.ToString(CultureInfo.InvariantCulture));
                        if (!(e is Viewport) && props != "0 BYLAYER BYLAYER -1 BYLAYER")
                            w.WriteLine("PROPS " + e.ObjectId.Handle + " " + props);
                        foreach (TypedValue v in e.XData?.AsArray() ?? new TypedValue[0])
                            w.WriteLine("XDATA " + e.ObjectId.Handle + " " + v.TypeCode + " " + Convert.ToString(v.Value, CultureInfo.InvariantCulture));
                    }
            }
        }
    }
}
