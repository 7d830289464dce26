// Stand-in for the CAD system: the drawing data extractor. A scan reads each drawing through the
// host's drawing loader and lists each block defined there as a type of object (in use when model
// space inserts it; inside the blocks it inserts with ExtractNestedBlocks, inside external references
// with ExtractBlocksInXRefs), with its general properties and its attributes; other entities are
// listed by their class (lines and circles with their geometry). Types of the same name from several
// drawings are one type. An extraction reads the selected properties of each object of a selected
// type into a table, one row an object.
using System;
using System.Collections.Generic;
using System.IO;
using System.Linq;
using Autodesk.AutoCAD.DatabaseServices;
using Autodesk.AutoCAD.Geometry;

namespace Autodesk.AutoCAD.DataExtraction
{
    public sealed class DxDrawingDataExtractor : IDxDrawingDataExtractor
    {
        private static readonly string[] BlockProperties = { "AcDxObjectTypeName", "Color", "Layer", "Linetype", "LineWeight", "PlotStyleName",
            "Position.X", "Position.Y", "Position.Z", "Normal.X", "Normal.Y", "Normal.Z", "Rotation", "ScaleFactors.X", "ScaleFactors.Y", "ScaleFactors.Z" };

        private static readonly string[] EntityProperties = { "AcDxObjectTypeName", "Color", "Layer", "Linetype", "LineWeight", "PlotStyleName" };

        /// <summary>
        /// Only lines, circles and block references get geometry properties in this stub; every
        /// other entity class gets the general properties alone, whereas AutoCAD's extraction also
        /// lists geometry for other classes such as arcs and polylines.
        /// </summary>
        private static readonly Dictionary<Type, string[]> Geometry = new Dictionary<Type, string[]>
        {
            { typeof(Line), new[] { "StartPoint.X", "StartPoint.Y", "StartPoint.Z", "EndPoint.X", "EndPoint.Y", "EndPoint.Z", "Length" } },
            { typeof(Circle), new[] { "Center.X", "Center.Y", "Center.Z", "Radius", "Diameter", "Circumference", "Area" } },
            { typeof(BlockReference), new[] { "Position.X", "Position.Y", "Position.Z", "Normal.X", "Normal.Y", "Normal.Z", "Rotation", "ScaleFactors.X", "ScaleFactors.Y", "ScaleFactors.Z" } },
        };

        public event DxProgressHandler OnProgress;

        public event DxErrorHandler OnError;

        public System.Data.DataTable ExtractedData { get; private set; }

        internal DxDrawingDataExtractor()
        {
        }

        public DxExtractorSettings Settings { get; } = new DxExtractorSettings();

        public List<IDxTypeDescriptor> DiscoveredTypesAndProperties { get; } = new List<IDxTypeDescriptor>();

        public bool DiscoverTypesAndProperties(string rootPath)
        {
            DiscoveredTypesAndProperties.Clear();
            foreach (string file in Drawings(rootPath))
            {
                Database db;
                try
                {
                    db = Open(file);
                }
                catch (System.Exception ex) when (ex is IOException || ex is FormatException || ex is UnauthorizedAccessException)
                {
                    return false;
                }
                DiscoverTypesAndProperties(db);
            }
            return true;
        }

        /// <summary>Adds the types found in an open drawing to those found so far.</summary>
        public void DiscoverTypesAndProperties(Database database)
        {
            var blocks = ((BlockTable)database.GetObject(database.BlockTableId)).Select(id => (BlockTableRecord)database.GetObject(id)).ToList();
            foreach (BlockTableRecord block in blocks.Where(b => !b.IsLayout && !b.IsFromExternalReference))
            {
                DxTypeDescriptor type = TypeFor(typeof(BlockReference), block.Name, BlockProperties);
                foreach (AttributeDefinition a in block.Select(database.GetObject).OfType<AttributeDefinition>())
                    if (!type.PropertyList.Any(p => p.GlobalName == a.Tag))
                        type.PropertyList.Add(new BlockAttributePropertyDescriptor(a.Tag));
            }
            var selected = new HashSet<long>(Settings.SelectedObjects.Select(h => h.Value));
            Walk(database, (BlockTableRecord)database.GetObject(database.CurrentSpaceId), selected, new HashSet<ObjectId>());
        }

        private void Walk(Database database, BlockTableRecord space, HashSet<long> selected, HashSet<ObjectId> walked)
        {
            foreach (ObjectId id in space)
            {
                if (selected.Count > 0 && space.ObjectId == database.CurrentSpaceId && !selected.Contains(id.Handle.Value))
                    continue;
                DBObject obj = database.GetObject(id);
                if (obj is BlockReference r)
                {
                    var block = (BlockTableRecord)database.GetObject(r.BlockTableRecord);
                    if (!block.IsFromExternalReference)
                        TypeFor(typeof(BlockReference), block.Name, BlockProperties).IsInUse = true;
                    ExtractFlags inside = block.IsFromExternalReference ? ExtractFlags.ExtractBlocksInXRefs : ExtractFlags.ExtractNestedBlocks;
                    if ((Settings.ExtractFlags & inside) != 0 && walked.Add(block.ObjectId))
                        Walk(database, block, selected, walked);
                }
                else if (!(obj is AttributeDefinition))
                    TypeFor(obj.GetType(), obj.GetType().Name, EntityProperties).IsInUse = true;
            }
        }

        private DxTypeDescriptor TypeFor(Type type, string name, string[] properties)
        {
            var found = (DxTypeDescriptor)DiscoveredTypesAndProperties.FirstOrDefault(t => t.Type == type && string.Equals(t.GlobalName, name, StringComparison.OrdinalIgnoreCase));
            if (found == null)
            {
                DiscoveredTypesAndProperties.Add(found = new DxTypeDescriptor(type, name));
                string[] geometry = Geometry.TryGetValue(type, out string[] g) ? g : new string[0];
                found.PropertyList.AddRange(properties.Select(p => geometry.Contains(p) ? new DxPropertyDescriptor(p, p.Replace('.', ' '), "Geometry", typeof(double))
                    : new DxPropertyDescriptor(p, p.Replace('.', ' '))));
                found.PropertyList.AddRange(geometry.Where(p => !properties.Contains(p)).Select(p => new DxPropertyDescriptor(p, p.Replace('.', ' '), "Geometry", typeof(double))));
            }
            return found;
        }

        /// <summary>The drawings of the list: its files, then those of its folders.</summary>
        private IEnumerable<string> Drawings(string rootPath)
        {
            foreach (IDxFileReference file in Settings.DrawingList.Files)
                if (file.Resolve(rootPath).Length > 0)
                    yield return file.Resolve(rootPath);
            foreach (IDxFolder folder in Settings.DrawingList.Folders)
                foreach (string file in ((DxFolder)folder).Drawings(rootPath).Where(f => f.Length > 0))
                    yield return file;
        }

        /// <summary>The open drawing itself when it is the file, else the file read.</summary>
        private static Database Open(string file)
        {
            Database working = HostApplicationServices.WorkingDatabase;
            if (working != null && working.Filename.Length > 0 && string.Equals(Path.GetFullPath(file), working.Filename, StringComparison.OrdinalIgnoreCase))
                return working;
            return Database.Read(file);
        }

        /// <summary>True when the drawings of the last scan share their units (INSUNITS).</summary>
        public bool IsDrawingHaveSameUnits()
        {
            var units = new HashSet<UnitsValue>();
            foreach (string file in Drawings(Environment.CurrentDirectory))
                try
                {
                    units.Add(Open(file).Insunits);
                }
                catch (System.Exception ex) when (ex is IOException || ex is FormatException || ex is UnauthorizedAccessException)
                {
                }
            return units.Count <= 1;
        }

        public bool ExtractData(string rootPath)
        {
            var table = new System.Data.DataTable("Extraction");
            table.Columns.Add("AcDxObjectTypeGlobalName", typeof(string));
            table.Columns.Add("AcDxObjectTypeName", typeof(string));
            foreach (var column in Settings.Columns)
                if (!table.Columns.Contains(column.Value))
                {
                    IDxPropertyDescriptor p = DiscoveredTypesAndProperties.Where(t => t.GlobalName == column.Key).SelectMany(t => t.Properties).FirstOrDefault(d => d.GlobalName == column.Value);
                    table.Columns.Add(column.Value, p?.PropertyType ?? typeof(string));
                }
            var files = Drawings(rootPath).ToList();
            var selected = new HashSet<long>(Settings.SelectedObjects.Select(h => h.Value));
            for (int i = 0; i < files.Count; i++)
            {
                var progress = new DxProgressEventArgs(files[i], i + 1, files.Count);
                OnProgress?.Invoke(this, progress);
                if (progress.CancelExport)
                    return false;
                Database db;
                try
                {
                    db = Open(files[i]);
                }
                catch (System.Exception ex) when (ex is IOException || ex is FormatException || ex is UnauthorizedAccessException)
                {
                    OnError?.Invoke(this, new DxErrorEventArgs(files[i], ex.Message));
                    continue;
                }
                foreach (ObjectId id in (BlockTableRecord)db.GetObject(db.CurrentSpaceId))
                {
                    if (selected.Count > 0 && !selected.Contains(id.Handle.Value))
                        continue;
                    var entity = db.GetObject(id) as Entity;
                    string type = entity is BlockReference r ? r.Name : entity?.GetType().Name;
                    var columns = Settings.Columns.Where(c => string.Equals(c.Key, type, StringComparison.OrdinalIgnoreCase)).Select(c => c.Value).ToList();
                    if (entity == null || entity is AttributeDefinition || columns.Count == 0)
                        continue;
                    System.Data.DataRow row = table.NewRow();
                    row["AcDxObjectTypeGlobalName"] = row["AcDxObjectTypeName"] = type;
                    foreach (string property in columns)
                        row[property] = Value(entity, property) ?? (object)DBNull.Value;
                    table.Rows.Add(row);
                }
            }
            ExtractedData = table;
            return true;
        }

        /// <summary>The value of the property of the entity; null where it has none.</summary>
        private static object Value(Entity e, string property)
        {
            switch (property)
            {
                case "AcDxObjectTypeName": return e is BlockReference r0 ? r0.Name : e.GetType().Name;
                case "Layer": return e.Layer;
                case "Color": return e.Color?.ToString() ?? "ByLayer";
                // In this stub, linetype and lineweight always read as ByLayer and the plot style
                // as ByColor, whatever the entity holds; AutoCAD's extraction reports the entity's
                // own values.
                case "Linetype": case "LineWeight": return "ByLayer";
                case "PlotStyleName": return "ByColor";
            }
            string[] parts = property.Split('.');
            Func<Point3d, object> axis = p => parts.Length < 2 ? null : parts[1] == "X" ? p.X : parts[1] == "Y" ? p.Y : parts[1] == "Z" ? (object)p.Z : null;
            if (e is BlockReference r)
            {
                switch (parts[0])
                {
                    case "Position": return axis(r.Position);
                    case "Normal": return axis(new Point3d(r.Normal.X, r.Normal.Y, r.Normal.Z));
                    case "Rotation": return r.Rotation * 180 / Math.PI;
                    // Every scale factor reads 1 in this stub, whatever scale the insertion has;
                    // AutoCAD reports the block reference's actual X, Y and Z scale factors.
                    case "ScaleFactors": return 1.0;
                }
                return r.Attributes.TryGetValue(property, out string value) ? value : null;
            }
            if (e is Line l)
                return parts[0] == "StartPoint" ? axis(l.StartPoint) : parts[0] == "EndPoint" ? axis(l.EndPoint) : parts[0] == "Length" ? l.StartPoint.GetVectorTo(l.EndPoint).Length : (object)null;
            if (e is Circle c)
            {
                switch (parts[0])
                {
                    case "Center": return axis(c.Center);
                    case "Radius": return c.Radius;
                    case "Diameter": return 2 * c.Radius;
                    case "Circumference": return 2 * Math.PI * c.Radius;
                    case "Area": return Math.PI * c.Radius * c.Radius;
                }
            }
            return null;
        }
    }
}
