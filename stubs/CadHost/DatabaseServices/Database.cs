// Stand-in for the CAD system: the drawing database. It holds the system variables in a table that
// starts from the usual defaults, and the objects by handle: the block table (model space and the
// block definitions, with their entities), the regapp table, and each object's xdata. Its drawing
// file is a plain text form that can be written by hand, one record a line (handles in hexadecimal):
//   ; comment
//   SYSVAR <name> <value>                    a system variable (COLORTHEME: the application's)
//   IMAGE <handle> <name>                    a raster image in model space
//   REGAPP <name>                            an application registered for xdata
//   BLOCK <handle> <name> [XREF]             a block definition; XREF marks one from an external reference
//   INSERT <handle> <block> <x,y,z> [<rotation degrees> [<normal x,y,z> [<in block> [<scale>]]]]
//                                            a block reference, in model space or in the named block (or layout)
//   SOLID <handle> <in block> <colour r,g,b or -> <min x,y,z> <max x,y,z> <shape>
//                                            a 3D solid (its extents and the shapes it was made from)
//   ATTDEF <handle> <in block> <tag>         an attribute definition in a block definition
//   XDATA <handle> <code> <value>            one xdata value of the object, in order; code 1001 starts
//                                            an application's group, 1000 is a string
//   SCALE, XREFSCALE                         annotation scales (see AnnotationScale); a drawing without
//                                            them has the host's (1:1, 1:2, 1:5, 1:10, 1:20, 1:50, 1:100, 2:1)
//   ANNOSCALE <handle> <scale name>          the object is annotative and has that scale
//   VIEW <handle> <name>                     a named view
//   MLSTYLE, MLELEMENT, MLINE                multiline styles and multilines (see MlineStyle and Mline);
//                                            a style named STANDARD takes the place of the default one
//   LAYER <handle> <name> [<colour index>] [OFF] [FROZEN] [LOCKED] [HIDDEN]
//                                            a layer (layer "0" is always there; a record of a name that is there sets it)
//   LAYOUT <handle> <name> <width,height>    a layout and its paper size: the first takes the place of Layout1 (with the
//                                            paper space viewport, number 1), others get a paper space block of their own
//   LINE <handle> <in> <layer> <x,y,z> <x,y,z>, CIRCLE <handle> <in> <layer> <centre> <radius>,
//   ARC <handle> <in> <layer> <centre> <radius> <start degrees> <end degrees>,
//   PLINE <handle> <in> <layer> <closed 0|1> <x,y[,bulge]>..., TEXT <handle> <in> <layer> <position> <height> <rotation degrees> <text>,
//   DIMENSION <handle> <in> <layer> <point> <point> <dimension line point> [<rotation degrees>]   (a rotated dimension),
//   PROXY <handle> <in> <layer> <class> <x,y,z>...   an object of a class no application defines, drawn as a polyline through its points
//                                            entities in model space (<in> *Model_Space or Model), on a layout (its name or its
//                                            block, *Paper_Space for the first) or in a block
//   PROPS <handle> <layer> [<colour> [<linetype> [<lineweight> [<transparency>]]]]
//                                            an entity's layer and own properties: colour BYLAYER, BYBLOCK, an index
//                                            or r,g,b; linetype BYLAYER, BYBLOCK or CONTINUOUS; lineweight -1 (by
//                                            layer), -2 (by block) or hundredths of a millimetre; transparency
//                                            BYLAYER, BYBLOCK or an alpha value
//   VIEWPORT <handle> <layout> <layer> <centre> <width> <height> <view centre x,y> <view height> [OFF] [FROZEN=<layer>,...]
//                                            a viewport of a layout: the window on the paper and the part of model space it shows
//                                            (scale: height over view height); numbered from 2 in their order (1 is the paper
//                                            space view); OFF, and the layers frozen in it
//   XREF <block> <path>                      the file that an external reference block comes from
//   DWGVAR <dictionary> <key> <value>        a drawing variable that a plug-in keeps in a named dictionary
//   ATTRIB <insert handle> <tag> <value>     the value of an attribute of a block reference
//   DATALINK, TABLE, CELL, CELLLINK          data links and tables in model space (see DataLink and Table)
// Handles 1 to 1F are the drawing's own (tables, dictionaries, layer 0, linetypes, styles, layouts, spaces).
using System;
using System.Collections.Generic;
using System.Globalization;
using System.IO;
using System.Linq;
using Autodesk.AutoCAD.Colors;
using Autodesk.AutoCAD.Geometry;

namespace Autodesk.AutoCAD.DatabaseServices
{
    /// <summary>
    /// Holds a drawing in memory: objects in a handle-sorted dictionary, variables in a per-drawing
    /// copy of Defaults (host variables in one static table that all instances share), and header
    /// values with no variable in a loose dictionary. Where AutoCAD reads and writes binary DWG,
    /// Read parses and Write emits the line-based text form, so only what those records carry
    /// survives a round trip. The constructor lays down most tables, the default records and the
    /// layouts at fixed handles below 0x20, and later objects get handles from 0x100 up. Cloner
    /// copies snapshots and remaps the ids they hold through an IdMapping.
    /// </summary>
    public sealed class Database : Autodesk.AutoCAD.Runtime.DisposableWrapper
    {
        /// <summary>The usual defaults; a variable's type is the type of its default.</summary>
        private static readonly Dictionary<string, object> Defaults = new Dictionary<string, object>(StringComparer.OrdinalIgnoreCase)
        {
            { "VTENABLE", (short)3 },
            { "VTDURATION", (short)750 },
            { "VTFPS", 7.0 },
            { "INSUNITS", (short)1 },
            { "CMLSTYLE", "STANDARD" },
            { "FULLOPEN", (short)1 },
            { "LAYLOCKFADECTL", (short)50 },
            { "LAYOUTREGENCTL", (short)2 },
            { "SETBYLAYERMODE", (short)255 },
            { "CMDDIA", (short)1 },
            { "CECOLOR", "BYLAYER" },
            { "INTERFERECOLOR", "1" },
            { "INTERFEREOBJVS", "Realistic" },
            { "INTERFEREVPVS", "3D Wireframe" },
            { "VSCURRENT", "2D Wireframe" },
            { "GRIPS", (short)2 },
            { "GTAUTO", (short)1 },
            { "TILEMODE", (short)1 },
            { "CVPORT", (short)2 },
            { "CTAB", "Model" },
            { "CLAYER", "0" },
            { "CELTYPE", "ByLayer" },
            { "TEXTSTYLE", "Standard" },
            { "PSTYLEMODE", (short)1 },
            { "CDYNDISPLAYMODE", (short)0 },
            { "GEOMARKERVISIBILITY", (short)1 },
            { "MLEADERSCALE", 1.0 },
            { "PREVIEWTYPE", (short)0 },
            { "BLOCKEDITOR", (short)0 },
            { "REFEDITNAME", "" },
            { "VPMAXIMIZEDSTATE", (short)0 },
            { "FILEDIA", (short)1 },
            { "ALLOWEXTENDEDNAMES", (short)1 },
            { "ANGBASE", 0.0 },
            { "ANGDIR", (short)0 },
            { "ANNOALLVISIBLE", (short)1 },
            { "ANNOTATIVEDWG", (short)0 },
            { "ATTMODE", (short)1 },
            { "AUNITS", (short)0 },
            { "AUPREC", (short)0 },
            { "CAMERADISPLAY", (short)0 },
            { "CAMERAHEIGHT", 0.0 },
            { "CELTSCALE", 1.0 },
            { "CHAMFERA", 0.5 },
            { "CHAMFERB", 0.5 },
            { "CHAMFERC", 1.0 },
            { "CHAMFERD", 0.0 },
            { "CMLJUST", (short)0 },
            { "CMLSCALE", 1.0 },
            { "CSHADOW", (short)0 },
            { "DGNFRAME", (short)0 },
            { "DIMADEC", (short)2 },
            { "DIMALT", (short)0 },
            { "DIMALTD", (short)2 },
            { "DIMALTF", 25.4 },
            { "DIMALTRND", 0.0 },
            { "DIMALTTD", (short)2 },
            { "DIMALTTZ", (short)0 },
            { "DIMALTU", (short)2 },
            { "DIMALTZ", (short)0 },
            { "DIMAPOST", "" },
            { "DIMARCSYM", (short)0 },
            { "DIMASO", (short)1 },
            { "DIMASSOC", (short)2 },
            { "DIMASZ", 2.5 },
            { "DIMATFIT", (short)3 },
            { "DIMAUNIT", (short)0 },
            { "DIMAZIN", (short)0 },
            { "DIMCEN", 2.5 },
            { "DIMDEC", (short)2 },
            { "DIMDLE", 0.0 },
            { "DIMDLI", 3.75 },
            { "DIMEXE", 1.25 },
            { "DIMEXO", 0.625 },
            { "DIMFRAC", (short)0 },
            { "DIMFXLEN", 1.0 },
            { "DIMFXLENON", (short)0 },
            { "DIMGAP", 0.625 },
            { "DIMJOGANG", 0.7853981633974483 },
            { "DIMJUST", (short)0 },
            { "DIMLFAC", 1.0 },
            { "DIMLIM", (short)0 },
            { "DIMLUNIT", (short)2 },
            { "DIMPOST", "" },
            { "DIMRND", 0.0 },
            { "DIMSAH", (short)0 },
            { "DIMSCALE", 1.0 },
            { "DIMSD1", (short)0 },
            { "DIMSD2", (short)0 },
            { "DIMSE1", (short)0 },
            { "DIMSE2", (short)0 },
            { "DIMSHO", (short)1 },
            { "DIMSOXD", (short)0 },
            { "DIMTAD", (short)0 },
            { "DIMTDEC", (short)2 },
            { "DIMTFAC", 1.0 },
            { "DIMTFILL", (short)0 },
            { "DIMTIH", (short)1 },
            { "DIMTIX", (short)0 },
            { "DIMTM", 0.0 },
            { "DIMTMOVE", (short)0 },
            { "DIMTOFL", (short)0 },
            { "DIMTOH", (short)1 },
            { "DIMTOL", (short)0 },
            { "DIMTOLJ", (short)0 },
            { "DIMTP", 0.0 },
            { "DIMTSZ", 0.0 },
            { "DIMTVP", 0.0 },
            { "DIMTXT", 2.5 },
            { "DIMTZIN", (short)0 },
            { "DIMUPT", (short)0 },
            { "DIMZIN", (short)0 },
            { "DISPSILH", (short)0 },
            { "DRAWORDERCTL", (short)3 },
            { "DWFFRAME", (short)0 },
            { "DXEVAL", (short)0 },
            { "ELEVATION", 0.0 },
            { "FACETRES", 0.5 },
            { "FILLETRAD", 0.0 },
            { "FILLMODE", (short)1 },
            { "HALOGAP", (short)0 },
            { "HIDETEXT", (short)0 },
            { "HPINHERIT", (short)0 },
            { "HYPERLINKBASE", "" },
            { "INDEXCTL", (short)0 },
            { "INTERSECTCOLOR", (short)0 },
            { "INTERSECTDISPLAY", (short)0 },
            { "ISOLINES", (short)4 },
            { "LATITUDE", 37.795 },
            { "LAYEREVAL", (short)0 },
            { "LAYERNOTIFY", (short)0 },
            { "LIGHTGLYPHDISPLAY", (short)0 },
            { "LIGHTINGUNITS", (short)0 },
            { "LIGHTSINBLOCKS", (short)1 },
            { "LIMCHECK", (short)0 },
            { "LINEWEIGHTDISPLAY", (short)0 },
            { "LOFTANG1", 1.5707963267948966 },
            { "LOFTANG2", 1.5707963267948966 },
            { "LOFTMAG1", 0.0 },
            { "LOFTMAG2", 0.0 },
            { "LOFTNORMALS", (short)1 },
            { "LOFTPARAM", (short)7 },
            { "LONGITUDE", -122.394 },
            { "LTSCALE", 1.0 },
            { "LUNITS", (short)2 },
            { "LUPREC", (short)4 },
            { "MAXACTVP", (short)64 },
            { "MEASUREMENT", (short)0 },
            { "MIRRTEXT", (short)1 },
            { "MSLTSCALE", (short)1 },
            { "MSOLESCALE", 1.0 },
            { "NORTHDIRECTION", 0.0 },
            { "OBSCUREDCOLOR", (short)0 },
            { "OBSCUREDLINETYPE", (short)0 },
            { "OLESTARTUP", (short)0 },
            { "ORTHOMODE", (short)0 },
            { "PDFFRAME", (short)0 },
            { "PDMODE", (short)0 },
            { "PLINEELLIPSE", (short)0 },
            { "PLINEGEN", (short)0 },
            { "PLINEWID", 0.0 },
            { "PSLTSCALE", (short)1 },
            { "PSOLHEIGHT", 80.0 },
            { "PSOLWIDTH", 5.0 },
            { "QTEXTMODE", (short)0 },
            { "REGENMODE", (short)1 },
            { "SAVEPROXYGRAPHICS", (short)0 },
            { "SHADEDGE", (short)0 },
            { "SHADEDIF", (short)0 },
            { "SHADOWPLANELOCATION", 0.0 },
            { "SHOWHIST", (short)0 },
            { "SKETCHINC", 1.0 },
            { "SKPOLY", (short)0 },
            { "SOLIDHIST", (short)0 },
            { "SORTENTS", (short)127 },
            { "SPLFRAME", (short)0 },
            { "SPLINESEGS", (short)8 },
            { "SPLINETYPE", (short)6 },
            { "STEPSIZE", 6.0 },
            { "STEPSPERSEC", 2.0 },
            { "SURFTAB1", (short)6 },
            { "SURFTAB2", (short)6 },
            { "SURFTYPE", (short)6 },
            { "SURFU", (short)6 },
            { "SURFV", (short)6 },
            { "THICKNESS", 0.0 },
            { "TIMEZONE", (short)0 },
            { "TRACEWID", 0.5 },
            { "TREEDEPTH", (short)3020 },
            { "TSTACKALIGN", (short)0 },
            { "TSTACKSIZE", (short)70 },
            { "UNITMODE", (short)0 },
            { "UPDATETHUMBNAIL", (short)0 },
            { "VISRETAIN", (short)1 },
            { "WORLDVIEW", (short)1 },
            { "XCLIPFRAME", (short)0 },
            { "XREFEDITENABLED", (short)1 },
            { "DBMOD", (short)0 },
        };

        /// <summary>
        /// Each drawing copies Defaults, so a change leaves other drawings alone; a name in neither
        /// this table nor HostVariables makes GetSystemVariable, and so SetSystemVariable, throw
        /// ArgumentException.
        /// </summary>
        private readonly Dictionary<string, object> systemVariables = new Dictionary<string, object>(Defaults, StringComparer.OrdinalIgnoreCase);

        /// <summary>The host's own variables, the same for every drawing (kept in its settings, not in the drawing file).</summary>
        private static readonly Dictionary<string, object> HostVariables = new Dictionary<string, object>(StringComparer.OrdinalIgnoreCase)
        {
            { "SDI", (short)0 },
            // The sheet set manager's open mode, the current profile's name.
            { "SSMOPENMODE", (short)1 },
            { "CPROFILE", "<<Unnamed Profile>>" },
            { "AUDITCTL", (short)0 },
            { "ISAVEBAK", (short)1 },
            // The last point given (not saved in the drawing); the action recorder's folder of macros (the folder
            // "Actions" beside the host) and its settings.
            { "LASTPOINT", Point3d.Origin },
            { "ACTRECPATH", System.IO.Path.Combine(AppDomain.CurrentDomain.BaseDirectory, "Actions") },
            { "ACTUI", (short)6 },
            // The block editor's settings (BESETTINGS), with the values that its window falls back to: the parameter
            // and grip colours (colour indexes as text), text alignment, font, sizes and the display modes.
            { "BPARAMETERCOLOR", "170" },
            { "BGRIPOBJCOLOR", "141" },
            { "BPTEXTHORIZONTAL", (short)0 },
            { "BPARAMETERFONT", "" },
            { "BPARAMETERSIZE", (short)12 },
            { "BGRIPOBJSIZE", (short)8 },
            { "BDEPENDENCYHIGHLIGHT", (short)1 },
            { "BTMARKDISPLAY", (short)1 },
            { "BACTIONBARMODE", (short)1 },
        };

        private readonly SortedDictionary<long, DBObject> objects = new SortedDictionary<long, DBObject>();
        private readonly BlockTable blockTable = new BlockTable();
        private readonly RegAppTable regAppTable = new RegAppTable();
        private readonly ViewTable viewTable = new ViewTable();
        private readonly BlockTableRecord modelSpace = new BlockTableRecord { Name = BlockTableRecord.ModelSpace };
        private readonly DBDictionary mlineStyles = new DBDictionary();
        private ObjectId cmlstyle;

        /// <summary>
        /// The block table, regapp table, model space and STANDARD multiline style come first, and
        /// the TransactionManager exists before AddDefaults fills in the rest; Read builds through
        /// this constructor, so DatabaseConstructed is not raised for it.
        /// </summary>
        internal Database()
        {
            AddObject(blockTable, 1);
            AddObject(regAppTable, 9);
            blockTable.Enter(modelSpace, 0x1F);
            AddObject(mlineStyles, 0x17);
            EnterStyle(new MlineStyle { Name = "STANDARD", Elements = { { new MlineStyleElement(0.5, Colors.Color.FromColor(System.Drawing.Color.White)), false },
                { new MlineStyleElement(-0.5, Colors.Color.FromColor(System.Drawing.Color.White)), false } } }, 0x18);
            TransactionManager = new TransactionManager(this);
            AddDefaults();
        }

        internal IEnumerable<DBVisualStyle> VisualStyles => objects.Values.OfType<DBVisualStyle>();

        public System.Collections.Generic.List<string> GetVisualStyleList() => VisualStyles.Select(v => v.Name).ToList();

        /// <summary>
        /// First throws InvalidOperationException for a name with no style, and AddDefaults makes
        /// just three, so INTERFEREVPVS set to, say, Conceptual makes the Interferevpvs getter
        /// throw.
        /// </summary>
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

        /// <summary>External references' symbols keep their own names here: nothing to restore.</summary>
        public void RestoreOriginalXrefSymbols()
        {
        }

        /// <summary>
        /// Empty as well: BindXrefs here renames no symbols, so there is nothing to switch back.
        /// </summary>
        public void RestoreForwardingXrefSymbols()
        {
        }

        internal IEnumerable<LayerTableRecord> Layers => layerTable.Select(id => (LayerTableRecord)GetObject(id)).Where(l => !l.IsErased);

        private readonly DBDictionary layerStates = new DBDictionary();

        /// <summary>The saved layer states (made when first asked for).</summary>
        internal DBDictionary LayerStatesDictionary
        {
            get
            {
                if (layerStates.ObjectId.IsNull)
                    AddObject(layerStates, 0);
                return layerStates;
            }
        }

        public LayerStateManager LayerStateManager { get; private set; }

        /// <summary>The viewports of the current paper layout, else of the first (number 1 first).</summary>
        public ObjectIdCollection GetViewports(bool bGetPaperspaceVports) => PaperLayout.GetViewports();

        /// <summary>The space that commands work in: model space, or paper space while the paper layout's own view is current.</summary>
        public ObjectId CurrentSpaceId => !TileMode && (short)GetSystemVariable("CVPORT") == 1 ? CurrentLayout.BlockTableRecordId : modelSpace.ObjectId;

        public ObjectId BlockTableId => blockTable.ObjectId;

        public ObjectId RegAppTableId => regAppTable.ObjectId;

        /// <summary>The named views' table: handles 1 to 1F are all the drawing's own, so it takes a new handle when first asked for.</summary>
        public ObjectId ViewTableId => viewTable.ObjectId.IsNull ? AddObject(viewTable, 0) : viewTable.ObjectId;

        public TransactionManager TransactionManager { get; }

        public ObjectId MLStyleDictionaryId => mlineStyles.ObjectId;

        /// <summary>The current multiline style (CMLSTYLE), set within the open transaction; one that is gone falls back to the style that CMLSTYLE names, or STANDARD.</summary>
        public ObjectId CmlstyleID
        {
            get
            {
                // A current style that has left the dictionary gives way to the one CMLSTYLE
                // names, else STANDARD (GetAt throws KeyNotFound if neither is there); writing
                // CMLSTYLE back from NameAt follows a rename, e.g. the current style renamed from
                // Walls to Outer turns CMLSTYLE into Outer.
                if (!mlineStyles.Any(e => e.Value == cmlstyle))
                    cmlstyle = mlineStyles.GetAt(mlineStyles.Contains((string)systemVariables["CMLSTYLE"]) ? (string)systemVariables["CMLSTYLE"] : "STANDARD");
                systemVariables["CMLSTYLE"] = mlineStyles.NameAt(cmlstyle);
                return cmlstyle;
            }
            set
            {
                ObjectId old = cmlstyle;
                object oldName = systemVariables["CMLSTYLE"];
                // The undo holds the old id and name, so aborting restores both; with no open
                // transaction there is no undo, and an id that isn't in the dictionary throws
                // KeyNotFound from NameAt before either value changes.
                TransactionManager.TopTransaction?.AddUndo(() => { cmlstyle = old; systemVariables["CMLSTYLE"] = oldName; });
                systemVariables["CMLSTYLE"] = mlineStyles.NameAt(value);
                cmlstyle = value;
            }
        }

        /// <summary>Puts a style read from the file into the style dictionary, in place of one of the same name.</summary>
        private void EnterStyle(MlineStyle style, long handle)
        {
            // The old style leaves the object table outright rather than being erased, so its id
            // no longer resolves; a STANDARD record in the file replaces the default style at 0x18
            // this way.
            if (mlineStyles.Contains(style.Name))
                RemoveObject(GetObject(mlineStyles.Remove(style.Name)));
            AddObject(style, handle);
            mlineStyles.SetAt(style.Name, style);
        }

        public UnitsValue Insunits { get => (UnitsValue)(short)GetSystemVariable("INSUNITS"); set => SetSystemVariable("INSUNITS", (short)value); }

        internal IEnumerable<DBObject> Objects => objects.Values;

        internal bool HasRegApp(string name) => regAppTable.Has(name);

        /// <summary>The id of the object with the handle; an unknown handle throws eUnknownHandle.</summary>
        public ObjectId GetObjectId(bool createIfNotFound, Handle objHandle, int identifier)
        {
            // createIfNotFound and identifier are ignored: an unknown handle always throws here,
            // where AutoCAD can give an id for it when createIfNotFound is true.
            if (!objects.ContainsKey(objHandle.Value))
                throw new Autodesk.AutoCAD.Runtime.Exception(Autodesk.AutoCAD.Runtime.ErrorStatus.UnknownHandle);
            return new ObjectId(this, objHandle.Value);
        }

        internal DBObject GetObject(ObjectId id)
        {
            DBObject obj;
            // An id of another drawing fails even when this one has its handle, so ids must go
            // through Cloner's translation before use across drawings.
            if (id.Database != this || !objects.TryGetValue(id.Handle.Value, out obj))
                throw new InvalidOperationException("eInvalidObjectId " + id);
            return obj;
        }

        /// <summary>Makes the object part of the drawing under the handle (0: the next free one).</summary>
        internal ObjectId AddObject(DBObject obj, long handle)
        {
            // One past the highest handle in use, but never below 0x100: after the defaults
            // (highest 0x1F) the first new object gets 0x100, and after a file with an object at
            // 0x2A0 the next gets 0x2A1.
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
            // A name the application binds (COLORTHEME) is stored there only, in the bound value's
            // type, and never reaches this drawing's table or file.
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

        private static double ReadNumber(string text) => double.Parse(text, NumberStyles.Float, CultureInfo.InvariantCulture);

        /// <summary>The block that a record names as its owner: *Model_Space, a layout (its paper space) or a block.</summary>
        private string Owner(string name) => layouts.Contains(name) ? ((BlockTableRecord)GetObject(((Layout)GetObject(layouts.GetAt(name))).BlockTableRecordId)).Name : name;

        /// <summary>A layout of the paper size: the first one read takes the place of Layout1 (with its paper space and paper viewport), the others get blocks of their own.</summary>
        private void ReadLayout(long handle, string name, Point3d paper)
        {
            Layout layout;
            // Only the first LAYOUT record reuses Layout1, ignoring its handle, and sizes the
            // paper viewport to the sheet: 420,297 gives a viewport 420 by 297 centred at
            // 210,148.5. Later records make new layouts; the second's block is
            // BlockTableRecord.PaperSpace with 0 after it, as Model and the first make Count 2.
            if (!readLayout)
            {
                readLayout = true;
                layout = (Layout)GetObject(layouts.GetAt("Layout1"));
                layouts.SetName("Layout1", name);
                layout.LayoutName = name;
                paperSpaceViewport.CenterPoint = new Point3d(paper.X / 2, paper.Y / 2, 0);
                paperSpaceViewport.Width = paper.X;
                paperSpaceViewport.Height = paper.Y;
                paperSpaceViewport.ViewCenter = new Point2d(paper.X / 2, paper.Y / 2);
                paperSpaceViewport.ViewHeight = paper.Y;
            }
            else
            {
                var block = new BlockTableRecord { Name = BlockTableRecord.PaperSpace + (layouts.Count - 2) };
                blockTable.Enter(block, 0);
                layout = new Layout { LayoutName = name, BlockTableRecordId = block.ObjectId, TabOrder = layouts.Count - 1 };
                EnterLayout(layout, handle);
            }
            layout.Limits = new Extents2d(0, 0, paper.X, paper.Y);
        }

        private bool readLayout;

        private static long ReadHandle(string text) => long.Parse(text, NumberStyles.HexNumber);

        private static string Num(double d) => d.ToString("R", CultureInfo.InvariantCulture);

        private static string Pt(double x, double y, double z) => Num(x) + "," + Num(y) + "," + Num(z);

        private static string P(Point3d p) => Pt(p.X, p.Y, p.Z);

        // The drawing's other tables, dictionaries and layouts (part 026's export), at handles of their own.
        private readonly Dictionary<string, object> header = new Dictionary<string, object>(StringComparer.OrdinalIgnoreCase);
        private readonly LayerTable layerTable = new LayerTable();
        private readonly LinetypeTable linetypeTable = new LinetypeTable();
        private readonly TextStyleTable textStyleTable = new TextStyleTable();
        private readonly DimStyleTable dimStyleTable = new DimStyleTable();
        private readonly UcsTable ucsTable = new UcsTable();
        private readonly ViewportTable viewportTable = new ViewportTable();
        private readonly DBDictionary layouts = new DBDictionary();
        private readonly DictionaryWithDefaultDictionary plotStyleNames = new DictionaryWithDefaultDictionary();
        private readonly DBDictionary materials = new DBDictionary(), visualStyles = new DBDictionary(), mleaderStyles = new DBDictionary(), tableStyles = new DBDictionary();
        private readonly BlockTableRecord paperSpace = new BlockTableRecord { Name = BlockTableRecord.PaperSpace };
        private readonly Viewport paperSpaceViewport = new Viewport { Number = 1 };

        /// <summary>A new drawing with the usual tables and records, a Model and a Layout1 layout; without a document, a drawing file can be read into it (ReadDwgFile).</summary>
        public Database(bool buildDefaultDrawing, bool noDocument)
            : this()
        {
            // buildDefaultDrawing and noDocument are ignored and the full default drawing is
            // always built, whereas AutoCAD with buildDefaultDrawing false gives an empty database
            // for ReadDwgFile; only this constructor raises DatabaseConstructed.
            DatabaseConstructed?.Invoke(this, EventArgs.Empty);
        }

        public static event EventHandler DatabaseConstructed;

        public event IdMappingEventHandler BeginDeepCloneTranslation;

        private void AddDefaults()
        {
            AddObject(layerTable, 2);
            AddObject(textStyleTable, 3);
            AddObject(linetypeTable, 5);
            AddObject(ucsTable, 7);
            AddObject(viewportTable, 8);
            AddObject(dimStyleTable, 0xA);
            AddObject(visualStyles, 0xB);
            AddObject(mleaderStyles, 0xC);
            AddObject(tableStyles, 0xD);
            AddObject(plotStyleNames, 0xE);
            AddObject(materials, 0xF);
            // Just three visual styles are made; a drawing in AutoCAD also has others such as
            // Conceptual, Hidden and Shaded.
            foreach (var style in new[] { (0x13, new DBVisualStyle { Name = "2D Wireframe" }), (4, new DBVisualStyle { Name = "3D Wireframe", Is3d = true, Type = VisualStyleType.Wireframe3D }),
                (6, new DBVisualStyle { Name = "Realistic", Is3d = true }) })
            {
                AddObject(style.Item2, style.Item1);
                visualStyles.SetAt(style.Item2.Name, style.Item2);
            }
            layerTable.Enter(new LayerTableRecord { Name = "0" }, 0x10);
            textStyleTable.Enter(new TextStyleTableRecord { Name = "Standard" }, 0x11);
            viewportTable.Enter(new ViewportTableRecord { Name = "*Active" }, 0x12);
            linetypeTable.Enter(new LinetypeTableRecord { Name = "ByBlock" }, 0x14);
            linetypeTable.Enter(new LinetypeTableRecord { Name = "ByLayer" }, 0x15);
            linetypeTable.Enter(new LinetypeTableRecord { Name = "Continuous", AsciiDescription = "Solid line" }, 0x16);
            AddObject(layouts, 0x1A);
            blockTable.Enter(paperSpace, 0x1B);
            dimStyleTable.Enter(new DimStyleTableRecord { Name = "Standard" }, 0x1D);
            EnterLayout(new Layout { LayoutName = "Model", ModelType = true, BlockTableRecordId = modelSpace.ObjectId }, 0x1E);
            EnterLayout(new Layout { LayoutName = "Layout1", BlockTableRecordId = paperSpace.ObjectId, TabOrder = 1 }, 0x1C);
            paperSpaceViewport.OwnerId = paperSpace.ObjectId;
            paperSpace.Entities.Add(AddObject(paperSpaceViewport, 0x19));
            ObjectContextManager = new ObjectContextManager();
            LayerStateManager = new LayerStateManager(this);
            // Done last: the STANDARD style's elements were built in the constructor before any
            // linetype existed, so they can take ByLayer only now.
            foreach (MlineStyleElement element in ((MlineStyle)GetObject(mlineStyles.GetAt("STANDARD"))).Elements)
                element.LinetypeId = ByLayerLinetype;
        }

        private void EnterLayout(Layout layout, long handle)
        {
            AddObject(layout, handle);
            layout.OwnerId = layouts.ObjectId;
            layouts.SetAt(layout.LayoutName, layout);
            ((BlockTableRecord)GetObject(layout.BlockTableRecordId)).LayoutId = layout.ObjectId;
        }

        /// <summary>
        /// Header values are not variables: Write emits none and Read sets only TABLESTYLE, so they
        /// last as long as the object, where AutoCAD keeps them in the DWG header; an unset name
        /// gives the caller's fallback, e.g. Limmax is 12,9 until set.
        /// </summary>
        private T Header<T>(string name, T defaultValue) => header.TryGetValue(name, out object v) ? (T)v : defaultValue;

        /// <summary>The record of that name in the table, or the null id.</summary>
        internal ObjectId Record(ObjectId tableId, string name)
        {
            var table = (SymbolTable)GetObject(tableId);
            return name != null && table.Has(name) ? table[name] : ObjectId.Null;
        }

        public ObjectId LayerTableId => layerTable.ObjectId;

        public ObjectId LinetypeTableId => linetypeTable.ObjectId;

        public ObjectId TextStyleTableId => textStyleTable.ObjectId;

        public ObjectId DimStyleTableId => dimStyleTable.ObjectId;

        public ObjectId UcsTableId => ucsTable.ObjectId;

        public ObjectId ViewportTableId => viewportTable.ObjectId;

        public ObjectId LayoutDictionaryId => layouts.ObjectId;

        public ObjectId PlotStyleNameDictionaryId => plotStyleNames.ObjectId;

        public ObjectId MaterialDictionaryId => materials.ObjectId;

        public ObjectId VisualStyleDictionaryId => visualStyles.ObjectId;

        public ObjectId MLeaderStyleDictionaryId => mleaderStyles.ObjectId;

        public ObjectId TableStyleDictionaryId => tableStyles.ObjectId;

        public DataLinkManager DataLinkManager => new DataLinkManager(this);

        /// <summary>
        /// Fixed world X and Y axes, also for the paper space pair below, where AutoCAD gives the
        /// current UCS's axes.
        /// </summary>
        public Vector3d Ucsxdir => new Vector3d(1, 0, 0);

        public Vector3d Ucsydir => new Vector3d(0, 1, 0);

        public Vector3d Pucsxdir => Ucsxdir;

        public Vector3d Pucsydir => Ucsydir;

        public ObjectId LayerZero => layerTable["0"];

        /// <summary>The visual style of views that name none.</summary>
        internal ObjectId DefaultVisualStyle => visualStyles.GetAt("2D Wireframe");

        public ObjectId ByBlockLinetype => linetypeTable["ByBlock"];

        public ObjectId ByLayerLinetype => linetypeTable["ByLayer"];

        public ObjectId ContinuousLinetype => linetypeTable["Continuous"];

        /// <summary>The paper space viewport of the current layout (number 1).</summary>
        public ObjectId PaperSpaceVportId => paperSpaceViewport.ObjectId;

        public ObjectId CurrentViewportTableRecordId => viewportTable["*Active"];

        public ObjectContextManager ObjectContextManager { get; private set; }

        public object SummaryInfo { get => Header<object>("SUMMARYINFO", null); set => header["SUMMARYINFO"] = value; }

        /// <summary>Model space (TILEMODE 1, the model tab current) or the layouts (0: a paper layout current, the first unless CTAB names one).</summary>
        public bool TileMode
        {
            get => (short)GetSystemVariable("TILEMODE") != 0;
            set
            {
                SetSystemVariable("TILEMODE", (short)(value ? 1 : 0));
                // Turning TILEMODE on always makes CTAB Model; turning it off moves CTAB only from
                // the model tab, to paper space's own layout (Layout1 unless renamed), so a
                // current Layout2 stays current.
                if (value || CurrentLayout.ModelType)
                    SetSystemVariable("CTAB", value ? "Model" : ((Layout)GetObject(paperSpace.LayoutId)).LayoutName);
            }
        }

        /// <summary>The layout that CTAB names.</summary>
        private Layout CurrentLayout => (Layout)GetObject(layouts.GetAt((string)GetSystemVariable("CTAB")));

        /// <summary>The paper layout that is current, else the first one.</summary>
        private Layout PaperLayout => CurrentLayout.ModelType ? (Layout)GetObject(paperSpace.LayoutId) : CurrentLayout;

        public ObjectId Clayer
        {
            // CLAYER holds a name, so the getter looks the layer up each time and gives the null
            // id when no record has that name; Celtype and Textstyle work the same way.
            get => Record(LayerTableId, (string)GetSystemVariable("CLAYER"));
            set => SetSystemVariable("CLAYER", ((SymbolTableRecord)GetObject(value)).Name);
        }

        public ObjectId Celtype
        {
            get => Record(LinetypeTableId, (string)GetSystemVariable("CELTYPE"));
            set => SetSystemVariable("CELTYPE", ((SymbolTableRecord)GetObject(value)).Name);
        }

        public ObjectId Textstyle
        {
            get => Record(TextStyleTableId, (string)GetSystemVariable("TEXTSTYLE"));
            set => SetSystemVariable("TEXTSTYLE", ((SymbolTableRecord)GetObject(value)).Name);
        }

        public AnnotationScale Cannoscale
        {
            get => (AnnotationScale)ObjectContextManager.GetContextCollection("ACDB_ANNOTATIONSCALES").CurrentContext;
            set => ObjectContextManager.GetContextCollection("ACDB_ANNOTATIONSCALES").CurrentContext = value;
        }

        /// <summary>
        /// Only this setter or Wblock's header copy changes it: adding entities leaves 1e20 on each
        /// axis (and -1e20 for Extmax).
        /// </summary>
        public Point3d Extmin { get => Header("EXTMIN", new Point3d(1e20, 1e20, 1e20)); set => header["EXTMIN"] = value; }

        public Point3d Extmax { get => Header("EXTMAX", new Point3d(-1e20, -1e20, -1e20)); set => header["EXTMAX"] = value; }

        /// <summary>Writes the drawing (its plain text form); a file in use or a folder that can't be written is refused.</summary>
        public void SaveAs(string fileName, DwgVersion version)
        {
            try
            {
                // Writes the text form whatever the version, where AutoCAD writes a DWG of it;
                // unlike the four-argument SaveAs this keeps no .bak and leaves Filename alone,
                // and any IOException, a missing folder included, or refused access becomes
                // FileSharingViolation.
                Write(fileName);
            }
            catch (IOException)
            {
                throw new Autodesk.AutoCAD.Runtime.Exception(Autodesk.AutoCAD.Runtime.ErrorStatus.FileSharingViolation);
            }
            catch (UnauthorizedAccessException)
            {
                throw new Autodesk.AutoCAD.Runtime.Exception(Autodesk.AutoCAD.Runtime.ErrorStatus.FileSharingViolation);
            }
        }

        /// <summary>In model space the *Active view; on a layout its viewport numbered CVPORT (the paper space viewport for 1).</summary>
        internal ObjectId ActiveViewportId
        {
            get
            {
                if (TileMode)
                    return CurrentViewportTableRecordId;
                short number = (short)GetSystemVariable("CVPORT");
                foreach (ObjectId id in (BlockTableRecord)GetObject(CurrentLayout.BlockTableRecordId))
                    if (GetObject(id) is Viewport v && v.Number == number)
                        return id;
                return PaperSpaceVportId;
            }
        }

        public PlotStyleDescriptor PlotStyleNameId { get => Header("PLOTSTYLENAMEID", new PlotStyleDescriptor(ObjectId.Null, PlotStyleNameType.PlotStyleNameByLayer)); set => header["PLOTSTYLENAMEID"] = value; }

        public bool AllowExtendedNames { get => (short)GetSystemVariable("ALLOWEXTENDEDNAMES") != 0; set => SetSystemVariable("ALLOWEXTENDEDNAMES", (short)(value ? 1 : 0)); }

        public double Angbase { get => (double)GetSystemVariable("ANGBASE"); set => SetSystemVariable("ANGBASE", value); }

        public int Angdir { get => (short)GetSystemVariable("ANGDIR"); set => SetSystemVariable("ANGDIR", (short)value); }

        public bool AnnoAllVisible { get => (short)GetSystemVariable("ANNOALLVISIBLE") != 0; set => SetSystemVariable("ANNOALLVISIBLE", (short)(value ? 1 : 0)); }

        public bool AnnotativeDwg { get => (short)GetSystemVariable("ANNOTATIVEDWG") != 0; set => SetSystemVariable("ANNOTATIVEDWG", (short)(value ? 1 : 0)); }

        public int Attmode { get => (short)GetSystemVariable("ATTMODE"); set => SetSystemVariable("ATTMODE", (short)value); }

        public int Aunits { get => (short)GetSystemVariable("AUNITS"); set => SetSystemVariable("AUNITS", (short)value); }

        public int Auprec { get => (short)GetSystemVariable("AUPREC"); set => SetSystemVariable("AUPREC", (short)value); }

        public bool CameraDisplay { get => (short)GetSystemVariable("CAMERADISPLAY") != 0; set => SetSystemVariable("CAMERADISPLAY", (short)(value ? 1 : 0)); }

        public double CameraHeight { get => (double)GetSystemVariable("CAMERAHEIGHT"); set => SetSystemVariable("CAMERAHEIGHT", value); }

        public double Celtscale { get => (double)GetSystemVariable("CELTSCALE"); set => SetSystemVariable("CELTSCALE", value); }

        public LineWeight Celweight { get => Header("CELWEIGHT", LineWeight.ByLayer); set => header["CELWEIGHT"] = value; }

        public double Chamfera { get => (double)GetSystemVariable("CHAMFERA"); set => SetSystemVariable("CHAMFERA", value); }

        public double Chamferb { get => (double)GetSystemVariable("CHAMFERB"); set => SetSystemVariable("CHAMFERB", value); }

        public double Chamferc { get => (double)GetSystemVariable("CHAMFERC"); set => SetSystemVariable("CHAMFERC", value); }

        public double Chamferd { get => (double)GetSystemVariable("CHAMFERD"); set => SetSystemVariable("CHAMFERD", value); }

        public ObjectId Cmaterial { get => Header("CMATERIAL", ObjectId.Null); set => header["CMATERIAL"] = value; }

        public int Cmljust { get => (short)GetSystemVariable("CMLJUST"); set => SetSystemVariable("CMLJUST", (short)value); }

        public double Cmlscale { get => (double)GetSystemVariable("CMLSCALE"); set => SetSystemVariable("CMLSCALE", value); }

        public int Cshadow { get => (short)GetSystemVariable("CSHADOW"); set => SetSystemVariable("CSHADOW", (short)value); }

        public int DgnFrame { get => (short)GetSystemVariable("DGNFRAME"); set => SetSystemVariable("DGNFRAME", (short)value); }

        public int Dimadec { get => (short)GetSystemVariable("DIMADEC"); set => SetSystemVariable("DIMADEC", (short)value); }

        public bool Dimalt { get => (short)GetSystemVariable("DIMALT") != 0; set => SetSystemVariable("DIMALT", (short)(value ? 1 : 0)); }

        public int Dimaltd { get => (short)GetSystemVariable("DIMALTD"); set => SetSystemVariable("DIMALTD", (short)value); }

        public double Dimaltf { get => (double)GetSystemVariable("DIMALTF"); set => SetSystemVariable("DIMALTF", value); }

        public double Dimaltrnd { get => (double)GetSystemVariable("DIMALTRND"); set => SetSystemVariable("DIMALTRND", value); }

        public int Dimalttd { get => (short)GetSystemVariable("DIMALTTD"); set => SetSystemVariable("DIMALTTD", (short)value); }

        public int Dimalttz { get => (short)GetSystemVariable("DIMALTTZ"); set => SetSystemVariable("DIMALTTZ", (short)value); }

        public int Dimaltu { get => (short)GetSystemVariable("DIMALTU"); set => SetSystemVariable("DIMALTU", (short)value); }

        public int Dimaltz { get => (short)GetSystemVariable("DIMALTZ"); set => SetSystemVariable("DIMALTZ", (short)value); }

        public string Dimapost { get => (string)GetSystemVariable("DIMAPOST"); set => SetSystemVariable("DIMAPOST", value); }

        public int Dimarcsym { get => (short)GetSystemVariable("DIMARCSYM"); set => SetSystemVariable("DIMARCSYM", (short)value); }

        public bool Dimaso { get => (short)GetSystemVariable("DIMASO") != 0; set => SetSystemVariable("DIMASO", (short)(value ? 1 : 0)); }

        public int DimAssoc { get => (short)GetSystemVariable("DIMASSOC"); set => SetSystemVariable("DIMASSOC", (short)value); }

        public double Dimasz { get => (double)GetSystemVariable("DIMASZ"); set => SetSystemVariable("DIMASZ", value); }

        public int Dimatfit { get => (short)GetSystemVariable("DIMATFIT"); set => SetSystemVariable("DIMATFIT", (short)value); }

        public int Dimaunit { get => (short)GetSystemVariable("DIMAUNIT"); set => SetSystemVariable("DIMAUNIT", (short)value); }

        public int Dimazin { get => (short)GetSystemVariable("DIMAZIN"); set => SetSystemVariable("DIMAZIN", (short)value); }

        public ObjectId Dimblk { get => Header("DIMBLK", ObjectId.Null); set => header["DIMBLK"] = value; }

        public ObjectId Dimblk1 { get => Header("DIMBLK1", ObjectId.Null); set => header["DIMBLK1"] = value; }

        public ObjectId Dimblk2 { get => Header("DIMBLK2", ObjectId.Null); set => header["DIMBLK2"] = value; }

        public double Dimcen { get => (double)GetSystemVariable("DIMCEN"); set => SetSystemVariable("DIMCEN", value); }

        public Color Dimclrd { get => Header("DIMCLRD", Color.FromColorIndex(ColorMethod.ByBlock, 0)); set => header["DIMCLRD"] = value; }

        public Color Dimclre { get => Header("DIMCLRE", Color.FromColorIndex(ColorMethod.ByBlock, 0)); set => header["DIMCLRE"] = value; }

        public Color Dimclrt { get => Header("DIMCLRT", Color.FromColorIndex(ColorMethod.ByBlock, 0)); set => header["DIMCLRT"] = value; }

        public int Dimdec { get => (short)GetSystemVariable("DIMDEC"); set => SetSystemVariable("DIMDEC", (short)value); }

        public double Dimdle { get => (double)GetSystemVariable("DIMDLE"); set => SetSystemVariable("DIMDLE", value); }

        public double Dimdli { get => (double)GetSystemVariable("DIMDLI"); set => SetSystemVariable("DIMDLI", value); }

        public char Dimdsep { get => Header("DIMDSEP", '.'); set => header["DIMDSEP"] = value; }

        public double Dimexe { get => (double)GetSystemVariable("DIMEXE"); set => SetSystemVariable("DIMEXE", value); }

        public double Dimexo { get => (double)GetSystemVariable("DIMEXO"); set => SetSystemVariable("DIMEXO", value); }

        public int Dimfrac { get => (short)GetSystemVariable("DIMFRAC"); set => SetSystemVariable("DIMFRAC", (short)value); }

        public double Dimfxlen { get => (double)GetSystemVariable("DIMFXLEN"); set => SetSystemVariable("DIMFXLEN", value); }

        public bool DimfxlenOn { get => (short)GetSystemVariable("DIMFXLENON") != 0; set => SetSystemVariable("DIMFXLENON", (short)(value ? 1 : 0)); }

        public double Dimgap { get => (double)GetSystemVariable("DIMGAP"); set => SetSystemVariable("DIMGAP", value); }

        public double Dimjogang { get => (double)GetSystemVariable("DIMJOGANG"); set => SetSystemVariable("DIMJOGANG", value); }

        public int Dimjust { get => (short)GetSystemVariable("DIMJUST"); set => SetSystemVariable("DIMJUST", (short)value); }

        public ObjectId Dimldrblk { get => Header("DIMLDRBLK", ObjectId.Null); set => header["DIMLDRBLK"] = value; }

        public double Dimlfac { get => (double)GetSystemVariable("DIMLFAC"); set => SetSystemVariable("DIMLFAC", value); }

        public bool Dimlim { get => (short)GetSystemVariable("DIMLIM") != 0; set => SetSystemVariable("DIMLIM", (short)(value ? 1 : 0)); }

        public ObjectId Dimltex1 { get => Header("DIMLTEX1", ObjectId.Null); set => header["DIMLTEX1"] = value; }

        public ObjectId Dimltex2 { get => Header("DIMLTEX2", ObjectId.Null); set => header["DIMLTEX2"] = value; }

        public ObjectId Dimltype { get => Header("DIMLTYPE", ObjectId.Null); set => header["DIMLTYPE"] = value; }

        public int Dimlunit { get => (short)GetSystemVariable("DIMLUNIT"); set => SetSystemVariable("DIMLUNIT", (short)value); }

        public LineWeight Dimlwd { get => Header("DIMLWD", LineWeight.ByBlock); set => header["DIMLWD"] = value; }

        public LineWeight Dimlwe { get => Header("DIMLWE", LineWeight.ByBlock); set => header["DIMLWE"] = value; }

        public string Dimpost { get => (string)GetSystemVariable("DIMPOST"); set => SetSystemVariable("DIMPOST", value); }

        public double Dimrnd { get => (double)GetSystemVariable("DIMRND"); set => SetSystemVariable("DIMRND", value); }

        public bool Dimsah { get => (short)GetSystemVariable("DIMSAH") != 0; set => SetSystemVariable("DIMSAH", (short)(value ? 1 : 0)); }

        public double Dimscale { get => (double)GetSystemVariable("DIMSCALE"); set => SetSystemVariable("DIMSCALE", value); }

        public bool Dimsd1 { get => (short)GetSystemVariable("DIMSD1") != 0; set => SetSystemVariable("DIMSD1", (short)(value ? 1 : 0)); }

        public bool Dimsd2 { get => (short)GetSystemVariable("DIMSD2") != 0; set => SetSystemVariable("DIMSD2", (short)(value ? 1 : 0)); }

        public bool Dimse1 { get => (short)GetSystemVariable("DIMSE1") != 0; set => SetSystemVariable("DIMSE1", (short)(value ? 1 : 0)); }

        public bool Dimse2 { get => (short)GetSystemVariable("DIMSE2") != 0; set => SetSystemVariable("DIMSE2", (short)(value ? 1 : 0)); }

        public bool Dimsho { get => (short)GetSystemVariable("DIMSHO") != 0; set => SetSystemVariable("DIMSHO", (short)(value ? 1 : 0)); }

        public bool Dimsoxd { get => (short)GetSystemVariable("DIMSOXD") != 0; set => SetSystemVariable("DIMSOXD", (short)(value ? 1 : 0)); }

        public ObjectId Dimstyle { get => Header("DIMSTYLE", ObjectId.Null); set => header["DIMSTYLE"] = value; }

        public int Dimtad { get => (short)GetSystemVariable("DIMTAD"); set => SetSystemVariable("DIMTAD", (short)value); }

        public int Dimtdec { get => (short)GetSystemVariable("DIMTDEC"); set => SetSystemVariable("DIMTDEC", (short)value); }

        public double Dimtfac { get => (double)GetSystemVariable("DIMTFAC"); set => SetSystemVariable("DIMTFAC", value); }

        public int Dimtfill { get => (short)GetSystemVariable("DIMTFILL"); set => SetSystemVariable("DIMTFILL", (short)value); }

        public Color Dimtfillclr { get => Header("DIMTFILLCLR", Color.FromColorIndex(ColorMethod.ByBlock, 0)); set => header["DIMTFILLCLR"] = value; }

        public bool Dimtih { get => (short)GetSystemVariable("DIMTIH") != 0; set => SetSystemVariable("DIMTIH", (short)(value ? 1 : 0)); }

        public bool Dimtix { get => (short)GetSystemVariable("DIMTIX") != 0; set => SetSystemVariable("DIMTIX", (short)(value ? 1 : 0)); }

        public double Dimtm { get => (double)GetSystemVariable("DIMTM"); set => SetSystemVariable("DIMTM", value); }

        public int Dimtmove { get => (short)GetSystemVariable("DIMTMOVE"); set => SetSystemVariable("DIMTMOVE", (short)value); }

        public bool Dimtofl { get => (short)GetSystemVariable("DIMTOFL") != 0; set => SetSystemVariable("DIMTOFL", (short)(value ? 1 : 0)); }

        public bool Dimtoh { get => (short)GetSystemVariable("DIMTOH") != 0; set => SetSystemVariable("DIMTOH", (short)(value ? 1 : 0)); }

        public bool Dimtol { get => (short)GetSystemVariable("DIMTOL") != 0; set => SetSystemVariable("DIMTOL", (short)(value ? 1 : 0)); }

        public int Dimtolj { get => (short)GetSystemVariable("DIMTOLJ"); set => SetSystemVariable("DIMTOLJ", (short)value); }

        public double Dimtp { get => (double)GetSystemVariable("DIMTP"); set => SetSystemVariable("DIMTP", value); }

        public double Dimtsz { get => (double)GetSystemVariable("DIMTSZ"); set => SetSystemVariable("DIMTSZ", value); }

        public double Dimtvp { get => (double)GetSystemVariable("DIMTVP"); set => SetSystemVariable("DIMTVP", value); }

        public ObjectId Dimtxsty { get => Header("DIMTXSTY", ObjectId.Null); set => header["DIMTXSTY"] = value; }

        public double Dimtxt { get => (double)GetSystemVariable("DIMTXT"); set => SetSystemVariable("DIMTXT", value); }

        public int Dimtzin { get => (short)GetSystemVariable("DIMTZIN"); set => SetSystemVariable("DIMTZIN", (short)value); }

        public bool Dimupt { get => (short)GetSystemVariable("DIMUPT") != 0; set => SetSystemVariable("DIMUPT", (short)(value ? 1 : 0)); }

        public int Dimzin { get => (short)GetSystemVariable("DIMZIN"); set => SetSystemVariable("DIMZIN", (short)value); }

        public bool DispSilh { get => (short)GetSystemVariable("DISPSILH") != 0; set => SetSystemVariable("DISPSILH", (short)(value ? 1 : 0)); }

        public ObjectId dragvs { get => Header("DRAGVS", ObjectId.Null); set => header["DRAGVS"] = value; }

        public int DrawOrderCtl { get => (short)GetSystemVariable("DRAWORDERCTL"); set => SetSystemVariable("DRAWORDERCTL", (short)value); }

        public int DwfFrame { get => (short)GetSystemVariable("DWFFRAME"); set => SetSystemVariable("DWFFRAME", (short)value); }

        public int DxEval { get => (short)GetSystemVariable("DXEVAL"); set => SetSystemVariable("DXEVAL", (short)value); }

        public double Elevation { get => (double)GetSystemVariable("ELEVATION"); set => SetSystemVariable("ELEVATION", value); }

        public double Facetres { get => (double)GetSystemVariable("FACETRES"); set => SetSystemVariable("FACETRES", value); }

        public double Filletrad { get => (double)GetSystemVariable("FILLETRAD"); set => SetSystemVariable("FILLETRAD", value); }

        public bool Fillmode { get => (short)GetSystemVariable("FILLMODE") != 0; set => SetSystemVariable("FILLMODE", (short)(value ? 1 : 0)); }

        public int HaloGap { get => (short)GetSystemVariable("HALOGAP"); set => SetSystemVariable("HALOGAP", (short)value); }

        public bool HideText { get => (short)GetSystemVariable("HIDETEXT") != 0; set => SetSystemVariable("HIDETEXT", (short)(value ? 1 : 0)); }

        public bool HpInherit { get => (short)GetSystemVariable("HPINHERIT") != 0; set => SetSystemVariable("HPINHERIT", (short)(value ? 1 : 0)); }

        public Point2d HpOrigin { get => Header("HPORIGIN", new Point2d(0, 0)); set => header["HPORIGIN"] = value; }

        public string HyperlinkBase { get => (string)GetSystemVariable("HYPERLINKBASE"); set => SetSystemVariable("HYPERLINKBASE", value); }

        public int Indexctl { get => (short)GetSystemVariable("INDEXCTL"); set => SetSystemVariable("INDEXCTL", (short)value); }

        public Point3d Insbase { get => Header("INSBASE", Point3d.Origin); set => header["INSBASE"] = value; }

        public int IntersectColor { get => (short)GetSystemVariable("INTERSECTCOLOR"); set => SetSystemVariable("INTERSECTCOLOR", (short)value); }

        public bool IntersectDisplay { get => (short)GetSystemVariable("INTERSECTDISPLAY") != 0; set => SetSystemVariable("INTERSECTDISPLAY", (short)(value ? 1 : 0)); }

        public int Isolines { get => (short)GetSystemVariable("ISOLINES"); set => SetSystemVariable("ISOLINES", (short)value); }

        public double Latitude { get => (double)GetSystemVariable("LATITUDE"); set => SetSystemVariable("LATITUDE", value); }

        public int LayerEval { get => (short)GetSystemVariable("LAYEREVAL"); set => SetSystemVariable("LAYEREVAL", (short)value); }

        public int LayerNotify { get => (short)GetSystemVariable("LAYERNOTIFY"); set => SetSystemVariable("LAYERNOTIFY", (short)value); }

        public int LightGlyphDisplay { get => (short)GetSystemVariable("LIGHTGLYPHDISPLAY"); set => SetSystemVariable("LIGHTGLYPHDISPLAY", (short)value); }

        public int LightingUnits { get => (short)GetSystemVariable("LIGHTINGUNITS"); set => SetSystemVariable("LIGHTINGUNITS", (short)value); }

        public bool LightsInBlocks { get => (short)GetSystemVariable("LIGHTSINBLOCKS") != 0; set => SetSystemVariable("LIGHTSINBLOCKS", (short)(value ? 1 : 0)); }

        public bool Limcheck { get => (short)GetSystemVariable("LIMCHECK") != 0; set => SetSystemVariable("LIMCHECK", (short)(value ? 1 : 0)); }

        public Point2d Limmax { get => Header("LIMMAX", new Point2d(12, 9)); set => header["LIMMAX"] = value; }

        public Point2d Limmin { get => Header("LIMMIN", new Point2d(0, 0)); set => header["LIMMIN"] = value; }

        public bool LineWeightDisplay { get => (short)GetSystemVariable("LINEWEIGHTDISPLAY") != 0; set => SetSystemVariable("LINEWEIGHTDISPLAY", (short)(value ? 1 : 0)); }

        public double LoftAng1 { get => (double)GetSystemVariable("LOFTANG1"); set => SetSystemVariable("LOFTANG1", value); }

        public double LoftAng2 { get => (double)GetSystemVariable("LOFTANG2"); set => SetSystemVariable("LOFTANG2", value); }

        public double LoftMag1 { get => (double)GetSystemVariable("LOFTMAG1"); set => SetSystemVariable("LOFTMAG1", value); }

        public double LoftMag2 { get => (double)GetSystemVariable("LOFTMAG2"); set => SetSystemVariable("LOFTMAG2", value); }

        public int LoftNormals { get => (short)GetSystemVariable("LOFTNORMALS"); set => SetSystemVariable("LOFTNORMALS", (short)value); }

        public int LoftParam { get => (short)GetSystemVariable("LOFTPARAM"); set => SetSystemVariable("LOFTPARAM", (short)value); }

        public double Longitude { get => (double)GetSystemVariable("LONGITUDE"); set => SetSystemVariable("LONGITUDE", value); }

        public double Ltscale { get => (double)GetSystemVariable("LTSCALE"); set => SetSystemVariable("LTSCALE", value); }

        public int Lunits { get => (short)GetSystemVariable("LUNITS"); set => SetSystemVariable("LUNITS", (short)value); }

        public int Luprec { get => (short)GetSystemVariable("LUPREC"); set => SetSystemVariable("LUPREC", (short)value); }

        public int Maxactvp { get => (short)GetSystemVariable("MAXACTVP"); set => SetSystemVariable("MAXACTVP", (short)value); }

        public int Measurement { get => (short)GetSystemVariable("MEASUREMENT"); set => SetSystemVariable("MEASUREMENT", (short)value); }

        public bool Mirrtext { get => (short)GetSystemVariable("MIRRTEXT") != 0; set => SetSystemVariable("MIRRTEXT", (short)(value ? 1 : 0)); }

        public ObjectId MLeaderstyle { get => Header("MLEADERSTYLE", ObjectId.Null); set => header["MLEADERSTYLE"] = value; }

        public bool MsLtScale { get => (short)GetSystemVariable("MSLTSCALE") != 0; set => SetSystemVariable("MSLTSCALE", (short)(value ? 1 : 0)); }

        public double MsOleScale { get => (double)GetSystemVariable("MSOLESCALE"); set => SetSystemVariable("MSOLESCALE", value); }

        public double NorthDirection { get => (double)GetSystemVariable("NORTHDIRECTION"); set => SetSystemVariable("NORTHDIRECTION", value); }

        public int ObscuredColor { get => (short)GetSystemVariable("OBSCUREDCOLOR"); set => SetSystemVariable("OBSCUREDCOLOR", (short)value); }

        public int ObscuredLineType { get => (short)GetSystemVariable("OBSCUREDLINETYPE"); set => SetSystemVariable("OBSCUREDLINETYPE", (short)value); }

        public bool OleStartUp { get => (short)GetSystemVariable("OLESTARTUP") != 0; set => SetSystemVariable("OLESTARTUP", (short)(value ? 1 : 0)); }

        public bool Orthomode { get => (short)GetSystemVariable("ORTHOMODE") != 0; set => SetSystemVariable("ORTHOMODE", (short)(value ? 1 : 0)); }

        public int PdfFrame { get => (short)GetSystemVariable("PDFFRAME"); set => SetSystemVariable("PDFFRAME", (short)value); }

        public int Pdmode { get => (short)GetSystemVariable("PDMODE"); set => SetSystemVariable("PDMODE", (short)value); }

        public bool PlineEllipse { get => (short)GetSystemVariable("PLINEELLIPSE") != 0; set => SetSystemVariable("PLINEELLIPSE", (short)(value ? 1 : 0)); }

        public bool Plinegen { get => (short)GetSystemVariable("PLINEGEN") != 0; set => SetSystemVariable("PLINEGEN", (short)(value ? 1 : 0)); }

        public double Plinewid { get => (double)GetSystemVariable("PLINEWID"); set => SetSystemVariable("PLINEWID", value); }

        public bool PlotStyleMode => (short)GetSystemVariable("PSTYLEMODE") != 0;

        public bool Psltscale { get => (short)GetSystemVariable("PSLTSCALE") != 0; set => SetSystemVariable("PSLTSCALE", (short)(value ? 1 : 0)); }

        public double PsolHeight { get => (double)GetSystemVariable("PSOLHEIGHT"); set => SetSystemVariable("PSOLHEIGHT", value); }

        public double PsolWidth { get => (double)GetSystemVariable("PSOLWIDTH"); set => SetSystemVariable("PSOLWIDTH", value); }

        public ObjectId PucsBase { get => Header("PUCSBASE", ObjectId.Null); set => header["PUCSBASE"] = value; }

        public bool Qtextmode { get => (short)GetSystemVariable("QTEXTMODE") != 0; set => SetSystemVariable("QTEXTMODE", (short)(value ? 1 : 0)); }

        public bool Regenmode { get => (short)GetSystemVariable("REGENMODE") != 0; set => SetSystemVariable("REGENMODE", (short)(value ? 1 : 0)); }

        public int Saveproxygraphics { get => (short)GetSystemVariable("SAVEPROXYGRAPHICS"); set => SetSystemVariable("SAVEPROXYGRAPHICS", (short)value); }

        public int Shadedge { get => (short)GetSystemVariable("SHADEDGE"); set => SetSystemVariable("SHADEDGE", (short)value); }

        public int Shadedif { get => (short)GetSystemVariable("SHADEDIF"); set => SetSystemVariable("SHADEDIF", (short)value); }

        public double ShadowPlaneLocation { get => (double)GetSystemVariable("SHADOWPLANELOCATION"); set => SetSystemVariable("SHADOWPLANELOCATION", value); }

        public int ShowHist { get => (short)GetSystemVariable("SHOWHIST"); set => SetSystemVariable("SHOWHIST", (short)value); }

        public double Sketchinc { get => (double)GetSystemVariable("SKETCHINC"); set => SetSystemVariable("SKETCHINC", value); }

        public bool Skpoly { get => (short)GetSystemVariable("SKPOLY") != 0; set => SetSystemVariable("SKPOLY", (short)(value ? 1 : 0)); }

        public int SolidHist { get => (short)GetSystemVariable("SOLIDHIST"); set => SetSystemVariable("SOLIDHIST", (short)value); }

        public int SortEnts { get => (short)GetSystemVariable("SORTENTS"); set => SetSystemVariable("SORTENTS", (short)value); }

        public bool Splframe { get => (short)GetSystemVariable("SPLFRAME") != 0; set => SetSystemVariable("SPLFRAME", (short)(value ? 1 : 0)); }

        public int Splinesegs { get => (short)GetSystemVariable("SPLINESEGS"); set => SetSystemVariable("SPLINESEGS", (short)value); }

        public int Splinetype { get => (short)GetSystemVariable("SPLINETYPE"); set => SetSystemVariable("SPLINETYPE", (short)value); }

        public double StepSize { get => (double)GetSystemVariable("STEPSIZE"); set => SetSystemVariable("STEPSIZE", value); }

        public double StepsPerSec { get => (double)GetSystemVariable("STEPSPERSEC"); set => SetSystemVariable("STEPSPERSEC", value); }

        public int Surftab1 { get => (short)GetSystemVariable("SURFTAB1"); set => SetSystemVariable("SURFTAB1", (short)value); }

        public int Surftab2 { get => (short)GetSystemVariable("SURFTAB2"); set => SetSystemVariable("SURFTAB2", (short)value); }

        public int Surftype { get => (short)GetSystemVariable("SURFTYPE"); set => SetSystemVariable("SURFTYPE", (short)value); }

        public int Surfu { get => (short)GetSystemVariable("SURFU"); set => SetSystemVariable("SURFU", (short)value); }

        public int Surfv { get => (short)GetSystemVariable("SURFV"); set => SetSystemVariable("SURFV", (short)value); }

        /// <summary>The current table style: every drawing has the style Standard (made when first asked for, at a new handle).</summary>
        public ObjectId Tablestyle
        {
            get
            {
                // Standard is made only when TABLESTYLE is unset and no table style exists; with a
                // style already in the dictionary and TABLESTYLE unset, the getter gives the null
                // id.
                if (!header.ContainsKey("TABLESTYLE") && tableStyles.Count == 0)
                    header["TABLESTYLE"] = tableStyles.SetAt("Standard", new TableStyle());
                return Header("TABLESTYLE", ObjectId.Null);
            }
            set => header["TABLESTYLE"] = value;
        }

        public double Thickness { get => (double)GetSystemVariable("THICKNESS"); set => SetSystemVariable("THICKNESS", value); }

        public int TimeZone { get => (short)GetSystemVariable("TIMEZONE"); set => SetSystemVariable("TIMEZONE", (short)value); }

        public double Tracewid { get => (double)GetSystemVariable("TRACEWID"); set => SetSystemVariable("TRACEWID", value); }

        public int Treedepth { get => (short)GetSystemVariable("TREEDEPTH"); set => SetSystemVariable("TREEDEPTH", (short)value); }

        public int TStackAlign { get => (short)GetSystemVariable("TSTACKALIGN"); set => SetSystemVariable("TSTACKALIGN", (short)value); }

        public int TstackSize { get => (short)GetSystemVariable("TSTACKSIZE"); set => SetSystemVariable("TSTACKSIZE", (short)value); }

        public ObjectId UcsBase { get => Header("UCSBASE", ObjectId.Null); set => header["UCSBASE"] = value; }

        public int Unitmode { get => (short)GetSystemVariable("UNITMODE"); set => SetSystemVariable("UNITMODE", (short)value); }

        public int UpdateThumbnail { get => (short)GetSystemVariable("UPDATETHUMBNAIL"); set => SetSystemVariable("UPDATETHUMBNAIL", (short)value); }

        public bool Visretain { get => (short)GetSystemVariable("VISRETAIN") != 0; set => SetSystemVariable("VISRETAIN", (short)(value ? 1 : 0)); }

        public bool Worldview { get => (short)GetSystemVariable("WORLDVIEW") != 0; set => SetSystemVariable("WORLDVIEW", (short)(value ? 1 : 0)); }

        public int XclipFrame { get => (short)GetSystemVariable("XCLIPFRAME"); set => SetSystemVariable("XCLIPFRAME", (short)value); }

        public bool XrefEditEnabled { get => (short)GetSystemVariable("XREFEDITENABLED") != 0; set => SetSystemVariable("XREFEDITENABLED", (short)(value ? 1 : 0)); }

        /// <summary>Clones the objects (with what they own) into the owner of the other drawing; the records they name
        /// (layers, linetypes, styles, blocks) come along by name, a record of a name the target has is kept (Ignore) or replaced.</summary>
        public void WblockCloneObjects(ObjectIdCollection identifiers, ObjectId id, IdMapping mapping, DuplicateRecordCloning cloning, bool deferTranslation)
        {
            // The objects come from their own drawing, whichever drawing is asked.
            Database source = identifiers.Count > 0 ? identifiers[0].Database : this;
            new Cloner(source, id.Database, mapping, cloning).Clone(identifiers, id);
            source.BeginDeepCloneTranslation?.Invoke(source, new IdMappingEventArgs(mapping));
        }

        /// <summary>Clones the objects into the owner in this drawing.</summary>
        public void DeepCloneObjects(ObjectIdCollection objectIds, ObjectId owner, IdMapping idMap, bool deferXlation)
        {
            // Ignore is fixed and deferXlation ignored; in one drawing no record maps onto another
            // by name, since Clone's name check needs two drawings, so a record copied into its
            // own table gets a $-suffixed name instead.
            new Cloner(this, this, idMap, DuplicateRecordCloning.Ignore).Clone(objectIds, owner);
            BeginDeepCloneTranslation?.Invoke(this, new IdMappingEventArgs(idMap));
        }

        /// <summary>A new drawing with this one's variables, records, blocks, model space and layouts (with their paper space entities).</summary>
        public Database Wblock()
        {
            var db = new Database(true, true);
            foreach (var pair in systemVariables)
                db.systemVariables[pair.Key] = pair.Value;
            foreach (var pair in header)
                db.header[pair.Key] = pair.Value;
            var map = new IdMapping();
            var cloner = new Cloner(this, db, map, DuplicateRecordCloning.Replace);
            foreach (SymbolTable table in new SymbolTable[] { layerTable, linetypeTable, textStyleTable, dimStyleTable, ucsTable })
                cloner.Clone(new ObjectIdCollection(table.ToArray()), cloner.Translate(table.ObjectId));
            cloner.Clone(new ObjectIdCollection(blockTable.Where(b => b != modelSpace.ObjectId && b != paperSpace.ObjectId).ToArray()), db.BlockTableId);
            cloner.Clone(new ObjectIdCollection(modelSpace.Entities.Where(e => !GetObject(e).IsErased).ToArray()), db.modelSpace.ObjectId);
            foreach (DBDictionaryEntry entry in layouts)
            {
                var layout = (Layout)GetObject(entry.Value);
                if (layout.ModelType)
                    continue;
                // The first layout's entities go into the new drawing's own paper space; mapping
                // that block and its viewport first makes references to them translate to the new
                // ones instead of being cloned. Other layouts' blocks are cloned with their
                // entities.
                ObjectId target = layout.BlockTableRecordId == paperSpace.ObjectId ? db.paperSpace.ObjectId : cloner.Clone(layout.BlockTableRecordId, db.BlockTableId);
                if (layout.BlockTableRecordId == paperSpace.ObjectId)
                {
                    map.Add(new IdPair(paperSpace.ObjectId, target, true));
                    map.Add(new IdPair(paperSpaceViewport.ObjectId, db.paperSpaceViewport.ObjectId, true));
                    cloner.Clone(new ObjectIdCollection(paperSpace.Entities.Where(e => e != paperSpaceViewport.ObjectId && !GetObject(e).IsErased).ToArray()), target);
                    db.paperSpaceViewport.CopyViewFrom(paperSpaceViewport);
                }
                Layout copy = db.layouts.Contains(layout.LayoutName) ? (Layout)db.GetObject(db.layouts.GetAt(layout.LayoutName)) : null;
                if (copy == null && target == db.paperSpace.ObjectId)
                {
                    // The layout of paper space keeps its record, under the source's name.
                    copy = (Layout)db.GetObject(db.paperSpace.LayoutId);
                    db.layouts.SetName(copy.LayoutName, layout.LayoutName);
                    copy.LayoutName = layout.LayoutName;
                }
                else if (copy == null)
                {
                    copy = new Layout { LayoutName = layout.LayoutName, BlockTableRecordId = target };
                    db.EnterLayout(copy, 0);
                }
                copy.Limits = layout.Limits;
                copy.TabOrder = layout.TabOrder;
                map.Add(new IdPair(layout.ObjectId, copy.ObjectId, true));
            }
            BeginDeepCloneTranslation?.Invoke(this, new IdMappingEventArgs(map));
            return db;
        }

        /// <summary>Binds the external references (blocks marked XREF hold their drawing's entities already): they become plain blocks.</summary>
        public void BindXrefs(ObjectIdCollection xrefIds, bool insertBind)
        {
            // The referenced drawing's objects are in this drawing already: binding maps each to itself.
            var map = new IdMapping { OriginalDatabase = this, DestinationDatabase = this };
            // insertBind is ignored and nothing is renamed, where AutoCAD renames xref-dependent
            // symbols (xref$0$name for a bind); only the xref flag changes, and the identity map
            // tells BeginDeepCloneTranslation handlers what was carried over.
            foreach (ObjectId id in xrefIds)
            {
                var block = (BlockTableRecord)GetObject(id);
                block.IsFromExternalReference = false;
                foreach (ObjectId e in block.Entities)
                    map.Add(new IdPair(e, e, false));
            }
            foreach (ObjectId id in linetypeTable.Concat(layerTable))
                map.Add(new IdPair(id, id, false));
            BeginDeepCloneTranslation?.Invoke(this, new IdMappingEventArgs(map));
        }

        /// <summary>The drawing (node 0) and its external reference blocks.</summary>
        public XrefGraph GetHostDwgXrefGraph(bool includeGhosts)
        {
            // includeGhosts is ignored; the graph holds the host and its xref blocks, no links are
            // made between nodes here, and an unsaved drawing gives node 0 an empty name.
            var graph = new XrefGraph();
            graph.Nodes.Add(new XrefGraphNode { Name = Path.GetFileNameWithoutExtension(Filename), BlockTableRecordId = ObjectId.Null, XrefStatus = XrefStatus.NotAnXref });
            foreach (BlockTableRecord b in blockTable.Select(GetObject).OfType<BlockTableRecord>().Where(b => b.IsFromExternalReference && !b.IsErased))
                graph.Nodes.Add(new XrefGraphNode { Name = b.Name, BlockTableRecordId = b.ObjectId, XrefStatus = b.XrefStatus });
            return graph;
        }

        /// <summary>Copies objects from one drawing into another (or the same) and points what they name at the copies.</summary>
        private sealed class Cloner
        {
            private readonly Database source, target;
            private readonly IdMapping map;
            private readonly DuplicateRecordCloning cloning;

            internal Cloner(Database source, Database target, IdMapping map, DuplicateRecordCloning cloning)
            {
                this.source = source;
                this.target = target;
                this.map = map;
                this.cloning = cloning;
                map.OriginalDatabase = source;
                map.DestinationDatabase = target;
                if (source != target)
                    foreach (var pair in new[] { (source.BlockTableId, target.BlockTableId), (source.LayerTableId, target.LayerTableId), (source.LinetypeTableId, target.LinetypeTableId),
                        (source.TextStyleTableId, target.TextStyleTableId), (source.DimStyleTableId, target.DimStyleTableId), (source.UcsTableId, target.UcsTableId),
                        (source.ViewportTableId, target.ViewportTableId), (source.RegAppTableId, target.RegAppTableId), (source.modelSpace.ObjectId, target.modelSpace.ObjectId),
                        (source.LayoutDictionaryId, target.LayoutDictionaryId), (source.MLStyleDictionaryId, target.MLStyleDictionaryId) })
                        if (!map.Contains(pair.Item1))
                            map.Add(new IdPair(pair.Item1, pair.Item2, false));
            }

            internal void Clone(ObjectIdCollection ids, ObjectId owner)
            {
                foreach (ObjectId id in ids)
                    Clone(id, owner);
            }

            /// <summary>The id of the object's copy in the target; a record of a taken name maps to the target's record.</summary>
            internal ObjectId Clone(ObjectId id, ObjectId ownerId)
            {
                if (map.Contains(id) && !map[id].Value.IsNull)
                    return map[id].Value;
                DBObject src = source.GetObject(id), owner = target.GetObject(ownerId);
                // Only across drawings does a record of a taken name map onto the target's;
                // Replace then overwrites that record from a translated snapshot while keeping its
                // id and owner, and never for blocks.
                if (src is SymbolTableRecord record && owner is SymbolTable table && table.Has(record.Name) && source != target)
                {
                    ObjectId existing = table[record.Name];
                    map.Add(new IdPair(id, existing, false));
                    if (cloning == DuplicateRecordCloning.Replace && !(src is BlockTableRecord))
                    {
                        DBObject old = target.GetObject(existing);
                        old.Restore(Translated(src.Snapshot()));
                        old.ObjectId = existing;
                        old.OwnerId = ownerId;
                    }
                    return existing;
                }
                DBObject copy = src.Snapshot();
                copy.IsErased = false;
                copy.ExtensionDictionary = ObjectId.Null;
                var block = copy as BlockTableRecord;
                if (block != null)
                    block.Entities.Clear();
                ObjectId newId = target.AddObject(copy, 0);
                copy.OwnerId = ownerId;
                map.Add(new IdPair(id, newId, true));
                if (owner is BlockTableRecord space && copy is Entity)
                    space.Entities.Add(newId);
                else if (owner is SymbolTable symbols && copy is SymbolTableRecord named)
                {
                    // A record whose name its table has already (a same-drawing copy) is renamed:
                    // a layer Walls becomes Walls$ followed by the copy's handle.
                    if (symbols.Has(named.Name))
                        named.Name = named.Name + "$" + newId.Handle;
                    symbols.Adopt(named);
                }
                else if (owner is DBDictionary dictionary && source.GetObject(src.OwnerId) is DBDictionary from)
                    dictionary.SetAt(from.NameAt(id), copy);
                Translated(copy);
                if (copy is Entity entity)
                    BringRecords(entity);
                if (block != null)
                    foreach (ObjectId e in ((BlockTableRecord)src).Entities.Where(e => !source.GetObject(e).IsErased))
                        Clone(e, newId);
                return newId;
            }

            /// <summary>Points the ids that the copy holds at their copies (cloning the records and blocks they name).</summary>
            private DBObject Translated(DBObject copy)
            {
                // Fields are walked from the object's type up to, not including, DBObject, so
                // OwnerId and ObjectId stay as set; List<ObjectId> fields drop ids that translate
                // to null, except in blocks, whose entity lists Clone fills itself.
                for (Type t = copy.GetType(); t != typeof(DBObject); t = t.BaseType)
                    foreach (var f in t.GetFields(System.Reflection.BindingFlags.Instance | System.Reflection.BindingFlags.NonPublic | System.Reflection.BindingFlags.Public | System.Reflection.BindingFlags.DeclaredOnly))
                        if (f.FieldType == typeof(ObjectId))
                            f.SetValue(copy, Translate((ObjectId)f.GetValue(copy)));
                        else if (f.FieldType == typeof(List<ObjectId>) && f.GetValue(copy) is List<ObjectId> ids && !(copy is BlockTableRecord))
                            f.SetValue(copy, ids.Select(Translate).Where(id => !id.IsNull).ToList());
                return copy;
            }

            internal ObjectId Translate(ObjectId id)
            {
                // Null ids and other drawings' ids pass unchanged, and so do unmapped ids in a
                // same-drawing copy; across drawings an unmapped record or block is cloned into
                // its translated table on demand, and anything else becomes null, such as an
                // entity that isn't being copied.
                if (id.IsNull || id.Database != source)
                    return id;
                if (map.Contains(id) && !map[id].Value.IsNull)
                    return map[id].Value;
                if (source == target)
                    return id;
                DBObject obj = source.GetObject(id);
                if (obj is SymbolTableRecord || obj is BlockTableRecord)
                    return Clone(id, Translate(obj.OwnerId));
                return ObjectId.Null;
            }

            /// <summary>The layer, linetype and text or dimension style that an entity names by name come along.</summary>
            private void BringRecords(Entity entity)
            {
                // Entities name these records by name, not id, so Translated alone wouldn't carry
                // them across drawings; Bring clones each into the target.
                if (source == target)
                    return;
                Bring(source.LayerTableId, entity.Layer);
                Bring(source.LinetypeTableId, entity.Linetype);
                if (entity is DBText text)
                    Bring(source.TextStyleTableId, text.TextStyleName);
                if (entity is MText mtext)
                    Bring(source.TextStyleTableId, mtext.TextStyleName);
                if (entity is Dimension dimension)
                {
                    Bring(source.TextStyleTableId, dimension.TextStyleName);
                    Bring(source.DimStyleTableId, dimension.DimensionStyleName);
                }
            }

            private void Bring(ObjectId tableId, string name)
            {
                ObjectId id = source.Record(tableId, name);
                if (!id.IsNull)
                    Translate(id);
            }
        }

        /// <summary>Reads the drawing file; with an audit list (recover), a line that can't be read is left out and
        /// noted there, and only a file with nothing that can be read fails.</summary>
        internal static Database Read(string path, List<string> audit = null, Database into = null)
        {
            var db = into ?? new Database();
            db.Filename = Path.GetFullPath(path).Replace('/', '\\');
            int readLines = 0, allLines = 0;
            bool scales = false;
            var views = new List<(long handle, string name)>();
            var xdata = new Dictionary<DBObject, List<TypedValue>>();
            int lineNo = 0;
            // Records apply in file order, so one naming a handle, block or layer (INSERT, ATTRIB,
            // PROPS, CELL, MLELEMENT, ANNOSCALE, XDATA, FROZEN=) must follow the record that makes
            // it; views and xdata values are entered after the loop.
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
                    // A split into at most three fields keeps a value with spaces whole, e.g.
                    // SYSVAR DIMPOST mm ea gives mm ea; a two-field record sets the empty string.
                    if (kind == "SYSVAR" && parts.Length >= 2)
                        db.SetSystemVariable(parts[1], parts.Length == 2 ? "" : line.Split(new[] { ' ', '\t' }, 3, StringSplitOptions.RemoveEmptyEntries)[2].Trim());
                    else if (kind == "IMAGE" && parts.Length >= 3)
                        db.AddEntity(new RasterImage { Name = line.Split(new[] { ' ', '\t' }, 3, StringSplitOptions.RemoveEmptyEntries)[2].Trim() }, ReadHandle(parts[1]), null);
                    else if (kind == "VIEW" && parts.Length >= 3)
                        views.Add((ReadHandle(parts[1]), line.Split(new[] { ' ', '\t' }, 3, StringSplitOptions.RemoveEmptyEntries)[2].Trim()));
                    else if (kind == "REGAPP" && parts.Length == 2)
                        db.regAppTable.Enter(new RegAppTableRecord { Name = parts[1] }, 0);
                    else if (kind == "BLOCK" && (parts.Length == 3 || parts.Length == 4 && parts[3].Equals("XREF", StringComparison.OrdinalIgnoreCase)))
                        db.blockTable.Enter(new BlockTableRecord { Name = parts[2], IsFromExternalReference = parts.Length == 4 }, ReadHandle(parts[1]));
                    else if (kind == "INSERT" && parts.Length >= 4 && parts.Length <= 8)
                    {
                        var r = new BlockReference(ReadPoint(parts[3]), db.blockTable[parts[2]]);
                        if (parts.Length > 4)
                            r.Rotation = double.Parse(parts[4], CultureInfo.InvariantCulture) * Math.PI / 180;
                        if (parts.Length > 5)
                        {
                            Point3d n = ReadPoint(parts[5]);
                            r.Normal = new Vector3d(n.X, n.Y, n.Z).GetNormal();
                        }
                        if (parts.Length > 7)
                            r.ScaleFactors = new Scale3d(ReadNumber(parts[7]));
                        db.AddEntity(r, ReadHandle(parts[1]), parts.Length > 6 ? db.Owner(parts[6]) : null);
                    }
                    else if (kind == "SOLID" && parts.Length >= 7)
                    {
                        var s = new Solid3d { Min = ReadPoint(parts[4]), Max = ReadPoint(parts[5]), Shape = string.Join(" ", parts.Skip(6)) };
                        s.Color = Autodesk.AutoCAD.Colors.Color.Parse(parts[3]);
                        db.AddEntity(s, ReadHandle(parts[1]), parts[2]);
                    }
                    else if ((kind == "SCALE" || kind == "XREFSCALE") && parts.Length >= 4)
                    {
                        // The first scale record empties the host's list, so the file's records
                        // form the whole list rather than adding to it.
                        if (!scales)
                            db.ObjectContextManager.Scales.Contexts.Clear();
                        scales = true;
                        db.AddScale(parts, line, kind == "XREFSCALE");
                    }
                    else if (kind == "ANNOSCALE" && parts.Length >= 3)
                    {
                        DBObject obj = db.GetObject(new ObjectId(db, ReadHandle(parts[1])));
                        obj.Annotative = AnnotativeStates.True;
                        obj.AddContext(db.ObjectContextManager.Scales.GetContext(line.Split(new[] { ' ', '\t' }, 3, StringSplitOptions.RemoveEmptyEntries)[2].Trim())
                            ?? throw new FormatException("no such annotation scale"));
                    }
                    else if (kind == "MLSTYLE" && parts.Length >= 6)
                        db.EnterStyle(MlineStyle.FromRecord(line), ReadHandle(parts[1]));
                    else if (kind == "MLELEMENT" && parts.Length == 4)
                    {
                        int[] c = parts[3].Split(',').Select(int.Parse).ToArray();
                        ((MlineStyle)db.GetObject(new ObjectId(db, ReadHandle(parts[1])))).Elements.Add(new MlineStyleElement(double.Parse(parts[2], CultureInfo.InvariantCulture),
                            Autodesk.AutoCAD.Colors.Color.FromColor(System.Drawing.Color.FromArgb(c[0], c[1], c[2])), db.ByLayerLinetype), false);
                    }
                    else if (kind == "MLINE" && parts.Length >= 5)
                    {
                        var m = new Mline { Style = db.GetObject(new ObjectId(db, ReadHandle(parts[2]))).ObjectId };
                        m.Vertices.AddRange(parts.Skip(3).Select(ReadPoint));
                        db.AddEntity(m, ReadHandle(parts[1]), null);
                    }
                    else if (kind == "ATTRIB" && parts.Length >= 3)
                        ((BlockReference)db.GetObject(new ObjectId(db, ReadHandle(parts[1])))).Attributes[parts[2].ToUpperInvariant()] =
                            parts.Length > 3 ? line.Split(new[] { ' ', '\t' }, 4, StringSplitOptions.RemoveEmptyEntries)[3] : "";
                    else if (kind == "DATALINK" && parts.Length >= 4)
                        db.AddObject(new DataLink { Name = parts[2], ConnectionString = line.Split(new[] { ' ', '\t' }, 4, StringSplitOptions.RemoveEmptyEntries)[3] }, ReadHandle(parts[1]));
                    else if (kind == "TABLE" && parts.Length == 6)
                    {
                        var t = new Table { Position = ReadPoint(parts[2]) };
                        t.SetSize(int.Parse(parts[3], CultureInfo.InvariantCulture), int.Parse(parts[4], CultureInfo.InvariantCulture));
                        db.AddEntity(t, ReadHandle(parts[1]), null);
                        t.TableStyle = db.Tablestyle; // after the table has its handle: the style Standard may be made at a new one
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
                    else if (kind == "LAYER" && parts.Length >= 3)
                    {
                        // A layer that exists, such as 0, is updated in place and the record's
                        // handle is unused; the flags are reset from the record, so a line without
                        // OFF turns the layer on.
                        var l = db.layerTable.Has(parts[2]) ? (LayerTableRecord)db.GetObject(db.layerTable[parts[2]]) : new LayerTableRecord { Name = parts[2] };
                        var flags = new HashSet<string>(parts.Skip(3), StringComparer.OrdinalIgnoreCase);
                        l.IsOff = flags.Remove("OFF");
                        l.IsFrozen = flags.Remove("FROZEN");
                        l.IsLocked = flags.Remove("LOCKED");
                        l.IsHidden = flags.Remove("HIDDEN");
                        // One number left after the flags is the colour index: LAYER 20 Walls 3
                        // LOCKED gives a locked layer of colour 3; any other leftover fails the
                        // line.
                        if (flags.Count == 1 && short.TryParse(flags.First(), NumberStyles.Integer, CultureInfo.InvariantCulture, out short colour))
                            l.Color = Autodesk.AutoCAD.Colors.Color.FromColorIndex(Autodesk.AutoCAD.Colors.ColorMethod.ByAci, colour);
                        else if (flags.Count > 0)
                            throw new FormatException("unknown layer flag " + flags.First());
                        if (l.ObjectId.IsNull)
                            db.layerTable.Enter(l, ReadHandle(parts[1]));
                    }
                    else if (kind == "LAYOUT" && parts.Length == 4)
                        db.ReadLayout(ReadHandle(parts[1]), parts[2], ReadPoint(parts[3]));
                    else if (kind == "LINE" && parts.Length == 6)
                        db.AddEntity(new Line(ReadPoint(parts[4]), ReadPoint(parts[5])) { Layer = parts[3] }, ReadHandle(parts[1]), db.Owner(parts[2]));
                    else if (kind == "CIRCLE" && parts.Length == 6)
                        db.AddEntity(new Circle(ReadPoint(parts[4]), Vector3d.ZAxis, ReadNumber(parts[5])) { Layer = parts[3] }, ReadHandle(parts[1]), db.Owner(parts[2]));
                    else if (kind == "ARC" && parts.Length == 8)
                        db.AddEntity(new Arc(ReadPoint(parts[4]), ReadNumber(parts[5]), ReadNumber(parts[6]) * Math.PI / 180, ReadNumber(parts[7]) * Math.PI / 180) { Layer = parts[3] },
                            ReadHandle(parts[1]), db.Owner(parts[2]));
                    else if (kind == "PLINE" && parts.Length >= 7)
                    {
                        var pline = new Polyline { Layer = parts[3], Closed = parts[4] == "1" };
                        foreach (string vertex in parts.Skip(5))
                        {
                            double[] v = vertex.Split(',').Select(ReadNumber).ToArray();
                            pline.AddVertexAt(pline.NumberOfVertices, new Point2d(v[0], v[1]), v.Length > 2 ? v[2] : 0, 0, 0);
                        }
                        db.AddEntity(pline, ReadHandle(parts[1]), db.Owner(parts[2]));
                    }
                    else if (kind == "TEXT" && parts.Length >= 8)
                        db.AddEntity(new DBText { Layer = parts[3], Position = ReadPoint(parts[4]), Height = ReadNumber(parts[5]), Rotation = ReadNumber(parts[6]) * Math.PI / 180,
                            TextString = line.Split(new[] { ' ', '\t' }, 8, StringSplitOptions.RemoveEmptyEntries)[7] }, ReadHandle(parts[1]), db.Owner(parts[2]));
                    else if (kind == "DIMENSION" && (parts.Length == 7 || parts.Length == 8))
                        db.AddEntity(new RotatedDimension(parts.Length == 8 ? ReadNumber(parts[7]) * Math.PI / 180 : 0, ReadPoint(parts[4]), ReadPoint(parts[5]), ReadPoint(parts[6]), "", ObjectId.Null) { Layer = parts[3] },
                            ReadHandle(parts[1]), db.Owner(parts[2]));
                    else if (kind == "VIEWPORT" && parts.Length >= 9)
                    {
                        Point3d center = ReadPoint(parts[4]), view = ReadPoint(parts[7]);
                        var vp = new Viewport { Layer = parts[3], CenterPoint = center, Width = ReadNumber(parts[5]), Height = ReadNumber(parts[6]), ViewCenter = new Point2d(view.X, view.Y), ViewHeight = ReadNumber(parts[8]) };
                        foreach (string flag in parts.Skip(9))
                        {
                            if (flag.Equals("OFF", StringComparison.OrdinalIgnoreCase))
                                vp.On = false;
                            else if (flag.StartsWith("FROZEN=", StringComparison.OrdinalIgnoreCase))
                                vp.FreezeLayersInViewport(flag.Substring(7).Split(',').Select(n => db.layerTable[n]).ToArray().GetEnumerator());
                            else
                                throw new FormatException("unknown viewport flag " + flag);
                        }
                        string owner = db.Owner(parts[2]);
                        // Counting the layout's viewports other than number 1 numbers the first
                        // VIEWPORT record of a layout 2, the next 3.
                        vp.Number = 2 + ((BlockTableRecord)db.GetObject(db.blockTable[owner])).Entities.Count(id => db.GetObject(id) is Viewport v && v.Number != 1);
                        db.AddEntity(vp, ReadHandle(parts[1]), owner);
                    }
                    else if (kind == "PROXY" && parts.Length >= 7)
                    {
                        var proxy = new ProxyEntity { Layer = parts[3], OriginalClassName = parts[4] };
                        foreach (string p in parts.Skip(5))
                            proxy.Graphics.Add(ReadPoint(p));
                        db.AddEntity(proxy, ReadHandle(parts[1]), db.Owner(parts[2]));
                    }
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
                    else if (kind == "XREF" && parts.Length >= 3)
                        ((BlockTableRecord)db.GetObject(db.blockTable[parts[1]])).PathName = line.Split(new[] { ' ', '\t' }, 3, StringSplitOptions.RemoveEmptyEntries)[2].Trim();
                    else if (kind == "DWGVAR" && parts.Length == 4)
                        db.DwgVars[parts[1] + "/" + parts[2]] = parts[3];
                    else if (kind == "XDATA" && parts.Length >= 4)
                    {
                        DBObject obj = db.GetObject(new ObjectId(db, ReadHandle(parts[1])));
                        // Values are only gathered here, each kept as the record's text, so an
                        // XDATA record may precede the REGAPP of its application, which the XData
                        // setter needs.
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
                        + "VIEW <handle> <name>, REGAPP <name>, BLOCK <handle> <name> [XREF], INSERT <handle> <block> <x,y,z> [<rotation> [<normal> [<in block>]]], "
                        + "SOLID <handle> <in block> <colour> <min> <max> <shape>, ATTDEF <handle> <in block> <tag>, XDATA <handle> <code> <value>, MLSTYLE, MLELEMENT, MLINE, "
                        + "LAYER, LAYOUT, LINE, CIRCLE, ARC, PLINE, TEXT, DIMENSION, PROXY, PROPS, VIEWPORT, XREF, DWGVAR <dictionary> <key> <value>, "
                        + "ATTRIB <insert handle> <tag> <value>, DATALINK <handle> <name> <connection>, TABLE <handle> <position> <rows> <columns> <style>, "
                        + "CELL or CELLLINK <table handle> <row> <column> <text or link handle>, "
                        + "SCALE|XREFSCALE <paper> <drawing> <name> or ANNOSCALE <handle> <scale>");
                }
            }
            // Outside the try, so an application missing from the regapp table ends the read even
            // when recovering.
            foreach (var pair in xdata)
                pair.Key.XData = new ResultBuffer(pair.Value.ToArray());
            // When the file gave its own scales and the current one isn't among them, it is looked
            // for by name, else the list's first becomes current: with 1:1 current and a file
            // listing only 1:50 and 1:100, 1:1 is not found and the first listed is taken.
            if (scales && !db.ObjectContextManager.Scales.Contains(db.Cannoscale))
                db.Cannoscale = (AnnotationScale)(db.ObjectContextManager.Scales.GetContext(db.Cannoscale.Name) ?? db.ObjectContextManager.Scales.First());
            if (views.Count > 0)
            {
                _ = db.ViewTableId; // the table takes its handle after the drawing's
                views.ForEach(v => db.viewTable.Enter(new ViewTableRecord { Name = v.name }, v.handle));
            }
            // Recovering fails only when every record failed, e.g. four records all left out; one
            // good record returns the drawing.
            if (audit != null && allLines > 0 && audit.Count == allLines)
                throw new FormatException(path + ": nothing in it can be read");
            return db;
        }

        /// <summary>A scale of the drawing file's scale list: one of the same name goes.</summary>
        private void AddScale(string[] parts, string line, bool temporary)
        {
            string name = line.Split(new[] { ' ', '\t' }, 4, StringSplitOptions.RemoveEmptyEntries)[3].Trim();
            ObjectContextManager.Scales.RemoveContext(name);
            ObjectContextManager.Scales.AddContext(new AnnotationScale { Name = name, PaperUnits = ReadNumber(parts[1]), DrawingUnits = ReadNumber(parts[2]), IsTemporaryScale = temporary });
        }

        /// <summary>The drawing variables that plug-ins keep in named dictionaries, as "dictionary/key".</summary>
        internal Dictionary<string, string> DwgVars { get; } = new Dictionary<string, string>(StringComparer.OrdinalIgnoreCase);

        public void ReadDwgFile(string fileName, FileShare shareOption, bool allowCPConversion, string password)
        {
            // shareOption, allowCPConversion and password are ignored and the text form is read
            // into this drawing over its defaults, whereas AutoCAD reads a DWG, normally into a
            // database built with buildDefaultDrawing false.
            Read(fileName, null, this);
        }

        /// <summary>The file the drawing was read from or last saved to, as the host names it: a Windows path (opened here under MONO_IOMAP).</summary>
        public string Filename { get; private set; } = "";

        /// <summary>Writes the drawing to the file; with ISAVEBAK 1 a file that is there is kept as .bak first.</summary>
        public void SaveAs(string fileName, bool bBakAndRename, DwgVersion version, object security)
        {
            // bBakAndRename, version and security are ignored and ISAVEBAK alone decides the
            // backup: with it at 1, saving over Plan.dwg first copies it to Plan.bak. AutoCAD
            // writes a DWG and takes the backup choice from bBakAndRename.
            if ((short)GetSystemVariable("ISAVEBAK") == 1 && File.Exists(fileName))
                File.Copy(fileName, Path.ChangeExtension(fileName, ".bak"), true);
            Write(fileName);
            Filename = Path.GetFullPath(fileName).Replace('/', '\\');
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
                foreach (ObjectId id in viewTable)
                    w.WriteLine("VIEW " + id.Handle + " " + ((ViewTableRecord)GetObject(id)).Name);
                foreach (ObjectId id in regAppTable)
                    w.WriteLine("REGAPP " + ((RegAppTableRecord)GetObject(id)).Name);
                foreach (LayerTableRecord l in Layers)
                    w.WriteLine("LAYER " + l.ObjectId.Handle + " " + l.Name + (l.Color.ColorMethod == ColorMethod.ByAci && l.Color.ColorIndex != 7 ? " " + l.Color.ColorIndex : "")
                        + (l.IsOff ? " OFF" : "") + (l.IsFrozen ? " FROZEN" : "") + (l.IsLocked ? " LOCKED" : "") + (l.IsHidden ? " HIDDEN" : ""));
                foreach (Layout layout in layouts.Select(entry => GetObject(entry.Value)).Cast<Layout>().Where(l => !l.ModelType).OrderBy(l => l.TabOrder))
                    w.WriteLine("LAYOUT " + layout.ObjectId.Handle + " " + layout.LayoutName + " " + Num(layout.Limits.MaxPoint.X) + "," + Num(layout.Limits.MaxPoint.Y));
                var blocks = blockTable.Select(id => (BlockTableRecord)GetObject(id)).ToList();
                foreach (BlockTableRecord b in blocks.Where(b => !b.IsLayout && !b.IsErased))
                    w.WriteLine("BLOCK " + b.ObjectId.Handle + " " + b.Name + (b.IsFromExternalReference ? " XREF" : ""));
                foreach (BlockTableRecord b in blocks.Where(b => b.PathName != null && !b.IsErased))
                    w.WriteLine("XREF " + b.Name + " " + b.PathName);
                foreach (AnnotationScale scale in ObjectContextManager.Scales)
                    w.WriteLine(scale.ToRecord());
                foreach (DBDictionaryEntry style in mlineStyles)
                    w.WriteLine(((MlineStyle)GetObject(style.Value)).ToRecords());
                foreach (DataLink link in objects.Values.OfType<DataLink>().Where(l => !l.IsErased))
                    w.WriteLine("DATALINK " + link.ObjectId.Handle + " " + link.Name.Replace(' ', '_') + " " + link.ConnectionString);
                foreach (BlockTableRecord b in blocks)
                    foreach (Entity e in b.Entities.Select(GetObject).Where(e => !e.IsErased))
                    {
                        string owner = b == modelSpace ? null : b.Name;
                        string space = b.IsLayout ? ((Layout)GetObject(b.LayoutId)).LayoutName : b.Name;
                        // INSERT writes its owner field outside model space, and in model space
                        // only when a scale follows, then as model space's block name so the scale
                        // keeps its position.
                        if (e is RasterImage image)
                            w.WriteLine("IMAGE " + image.ObjectId.Handle + " " + image.Name);
                        else if (e is BlockReference r)
                            w.WriteLine("INSERT " + r.ObjectId.Handle + " " + r.Name + " " + Pt(r.Position.X, r.Position.Y, r.Position.Z) + " "
                                + Num(r.Rotation * 180 / Math.PI) + " " + Pt(r.Normal.X, r.Normal.Y, r.Normal.Z) + (owner == null && r.ScaleFactors.X == 1 ? "" : " " + (owner ?? b.Name))
                                + (r.ScaleFactors.X == 1 ? "" : " " + Num(r.ScaleFactors.X)));
                        else if (e is Mline m)
                            w.WriteLine(m.ToRecord());
                        else if (e is Solid3d s)
                            w.WriteLine("SOLID " + s.ObjectId.Handle + " " + b.Name + " " + (s.Color.IsByLayer ? "-" : s.Color.ToString()) + " "
                                + Pt(s.Min.X, s.Min.Y, s.Min.Z) + " " + Pt(s.Max.X, s.Max.Y, s.Max.Z) + " " + s.Shape);
                        else if (e is AttributeDefinition a)
                            w.WriteLine(a.Write(b.Name));
                        else if (e is Line l)
                            w.WriteLine("LINE " + l.ObjectId.Handle + " " + space + " " + l.Layer + " " + P(l.StartPoint) + " " + P(l.EndPoint));
                        else if (e is Circle c)
                            w.WriteLine("CIRCLE " + c.ObjectId.Handle + " " + space + " " + c.Layer + " " + P(c.Center) + " " + Num(c.Radius));
                        else if (e is Arc arc)
                            w.WriteLine("ARC " + arc.ObjectId.Handle + " " + space + " " + arc.Layer + " " + P(arc.Center) + " " + Num(arc.Radius) + " "
                                + Num(arc.StartAngle * 180 / Math.PI) + " " + Num(arc.EndAngle * 180 / Math.PI));
                        else if (e is Polyline pl)
                            w.WriteLine("PLINE " + pl.ObjectId.Handle + " " + space + " " + pl.Layer + " " + (pl.Closed ? "1" : "0") + string.Concat(Enumerable.Range(0, pl.NumberOfVertices)
                                .Select(i => " " + Num(pl.GetPoint3dAt(i).X) + "," + Num(pl.GetPoint3dAt(i).Y) + (pl.GetBulgeAt(i) == 0 ? "" : "," + Num(pl.GetBulgeAt(i))))));
                        else if (e is DBText t)
                            w.WriteLine("TEXT " + t.ObjectId.Handle + " " + space + " " + t.Layer + " " + P(t.Position) + " " + Num(t.Height) + " " + Num(t.Rotation * 180 / Math.PI) + " " + t.TextString);
                        else if (e is RotatedDimension d)
                            w.WriteLine("DIMENSION " + d.ObjectId.Handle + " " + space + " " + d.Layer + " " + P(d.XLine1Point) + " " + P(d.XLine2Point) + " " + P(d.DimLinePoint) + " " + Num(d.Rotation * 180 / Math.PI));
                        else if (e is Viewport vp && vp.Number != 1)
                            w.WriteLine("VIEWPORT " + vp.ObjectId.Handle + " " + space + " " + vp.Layer + " " + P(vp.CenterPoint) + " " + Num(vp.Width) + " " + Num(vp.Height) + " "
                                + Num(vp.ViewCenter.X) + "," + Num(vp.ViewCenter.Y) + " " + Num(vp.ViewHeight) + (vp.On ? "" : " OFF")
                                + (vp.FrozenLayers.Any() ? " FROZEN=" + string.Join(",", vp.FrozenLayers.Select(id => ((LayerTableRecord)GetObject(id)).Name)) : ""));
                        else if (e is ProxyEntity proxy)
                            w.WriteLine("PROXY " + proxy.ObjectId.Handle + " " + space + " " + proxy.Layer + " " + proxy.OriginalClassName + string.Concat(proxy.Graphics.Select(p => " " + P(p))));
                        else if (e is Table table)
                            foreach (string record in table.Records(((TableStyle)GetObject(table.TableStyle)).Name))
                                w.WriteLine(record);
                        if (e is BlockReference withAttributes)
                            foreach (var attribute in withAttributes.Attributes)
                                w.WriteLine("ATTRIB " + e.ObjectId.Handle + " " + attribute.Key + " " + attribute.Value);
                        // Records with a layer of their own name it there; PROPS gives the others' layer, and each one's own properties.
                        bool layerNamed = e is Line || e is Circle || e is Arc || e is Polyline || e is DBText || e is RotatedDimension || e is Viewport || e is ProxyEntity;
                        string props = e.Color + " " + e.Linetype.ToUpperInvariant() + " " + (int)e.LineWeight + " "
                            + (e.Transparency.IsByLayer ? "BYLAYER" : e.Transparency.IsByBlock ? "BYBLOCK" : e.Transparency.Alpha.ToString(CultureInfo.InvariantCulture));
                        // PROPS is written for any property not by layer, or for a record with no
                        // layer field off layer 0: a solid on Walls with default properties gets
                        // PROPS <handle> Walls BYLAYER BYLAYER -1 BYLAYER. Viewports never get
                        // one.
                        if (!(e is Viewport) && (props != "BYLAYER BYLAYER -1 BYLAYER" || !layerNamed && e.Layer != "0"))
                            w.WriteLine("PROPS " + e.ObjectId.Handle + " " + e.Layer + " " + props);
                        foreach (string scale in e.Annotative == AnnotativeStates.True ? e.Contexts : new List<string>())
                            w.WriteLine("ANNOSCALE " + e.ObjectId.Handle + " " + scale);
                        foreach (TypedValue v in e.XData?.AsArray() ?? new TypedValue[0])
                            w.WriteLine("XDATA " + e.ObjectId.Handle + " " + v.TypeCode + " " + Convert.ToString(v.Value, CultureInfo.InvariantCulture));
                    }
            }
        }

        public event DatabaseIOEventHandler BeginSave;

        public event DatabaseIOEventHandler SaveComplete;

        public event System.EventHandler AbortSave;

        /// <summary>Saves the drawing to the file (the host's QSAVE and SAVEAS), with the save events around it; a saved drawing is unmodified (DBMOD 0).</summary>
        internal void Save(string fileName)
        {
            BeginSave?.Invoke(this, new DatabaseIOEventArgs(fileName));
            // DBMOD is cleared before writing so the file records an unmodified drawing; only an
            // I/O or access failure restores it and raises AbortSave, other exceptions pass with
            // DBMOD still 0.
            object modified = GetSystemVariable("DBMOD");
            SetSystemVariable("DBMOD", (short)0);
            try
            {
                SaveAs(fileName, true, DwgVersion.Current, null);
            }
            catch (System.Exception ex) when (ex is IOException || ex is UnauthorizedAccessException)
            {
                SetSystemVariable("DBMOD", modified);
                AbortSave?.Invoke(this, EventArgs.Empty);
                throw;
            }
            SaveComplete?.Invoke(this, new DatabaseIOEventArgs(Filename));
        }
    }
}
