// Stand-in for the CAD system: the drawing data extractor. A scan reads each drawing through the
// host's drawing loader and lists each block defined there as a type of object (in use when model
// space inserts it; inside the blocks it inserts with ExtractNestedBlocks, inside external references
// with ExtractBlocksInXRefs), with its general properties and its attributes; other entities are
// listed by their class. Types of the same name from several drawings are one type.
using System;
using System.Collections.Generic;
using System.IO;
using System.Linq;
using Autodesk.AutoCAD.DatabaseServices;

namespace Autodesk.AutoCAD.DataExtraction
{
    public sealed class DxDrawingDataExtractor : IDxDrawingDataExtractor
    {
        private static readonly string[] BlockProperties = { "AcDxObjectTypeName", "Color", "Layer", "Linetype", "LineWeight", "PlotStyleName",
            "Position.X", "Position.Y", "Position.Z", "Normal.X", "Normal.Y", "Normal.Z", "Rotation", "ScaleFactors.X", "ScaleFactors.Y", "ScaleFactors.Z" };

        private static readonly string[] EntityProperties = { "AcDxObjectTypeName", "Color", "Layer", "Linetype", "LineWeight", "PlotStyleName" };

        internal DxDrawingDataExtractor()
        {
        }

        public DxExtractorSettings Settings { get; } = new DxExtractorSettings();

        public List<IDxTypeDescriptor> DiscoveredTypesAndProperties { get; } = new List<IDxTypeDescriptor>();

        public bool DiscoverTypesAndProperties(string rootPath)
        {
            DiscoveredTypesAndProperties.Clear();
            foreach (IDxFileReference file in Settings.DrawingList.Files)
            {
                Database db;
                try
                {
                    db = Database.Read(file.Resolve(rootPath));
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
            foreach (BlockTableRecord block in blocks.Where(b => b.ObjectId != database.CurrentSpaceId && !b.IsLayout && !b.IsFromExternalReference))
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
                found.PropertyList.AddRange(properties.Select(p => new DxPropertyDescriptor(p, p.Replace('.', ' '))));
            }
            return found;
        }
    }
}
