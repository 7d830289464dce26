/*
 * Opens a DWG file into a database of its own and reads it for indexing. OpenDwgFile must succeed
 * first, since IndexFile reads through m_db; CloseDwgFile drops that database again. IndexFile
 * opens one transaction and, depending on the option, gathers either file-level facts and drawing
 * counts or one property group per layer, block and entity, keyed by the object's handle.
 * AddObject is the shared step behind every object: it always adds the name and stops there when
 * only texts are wanted.
 */
using System;
using System.Collections.Generic;
using System.IO;
using Autodesk.AutoCAD.DatabaseServices;
using Autodesk.AutoCAD.DwgIndx;

namespace Connect.Extraction.Extractors.AutoCADExtractor
{
    /// <summary>
    /// Opens a drawing for indexing and reads its properties: the file's own (FileProperties), one set
    /// per object of the drawing, keyed by its handle (DeepIndex), and its texts (FullContents).
    /// </summary>
    public class ACADIndexer
    {
        public enum ACADIndexerOptions
        {
            FileProperties,
            DeepIndex,
            FullContents,
        }

        /// <summary>The host's services; set by the plug-in's start, or by a worker that hosts the indexer itself.</summary>
        public static HostApplicationServices m_hostService;

        private Database m_db;

        /// <summary>Reads the drawing into a database of its own and makes it the working database.</summary>
        public bool OpenDwgFile(string dwgPath)
        {
            try
            {
                // Creates an empty database with no document attached, so reading the file fills
                // it without touching any open drawing.
                Database db = new Database(false, true);
                db.ReadDwgFile(dwgPath, FileShare.Read, true, "");
                // m_db is only replaced once the read has succeeded, so a failed open keeps the
                // drawing opened before it.
                m_db = db;
                HostApplicationServices.WorkingDatabase = db;
                return true;
            }
            catch (System.Exception ex) when (ex is IOException || ex is FormatException || ex is UnauthorizedAccessException)
            {
                // Only I/O, format and access errors end here as false; any other exception,
                // including AutoCAD's own, reaches the caller.
                return false;
            }
        }

        public void CloseDwgFile()
        {
            // After this, IndexFile reaches a null database and reports status Failed until
            // another drawing is opened.
            m_db = null;
        }

        /// <summary>The properties that the option asks for; status Failed with the exception when they can't be read.</summary>
        public List<IndexObjectProperty> IndexFile(string filePath, ACADIndexerOptions options, out IndexStatus status)
        {
            var props = new List<IndexObjectProperty>();
            try
            {
                // All reads share this one transaction, which the using block ends.
                using (Transaction tr = m_db.TransactionManager.StartTransaction())
                {
                    if (options == ACADIndexerOptions.FileProperties)
                        AddFileProperties(props, filePath, tr);
                    else
                        AddObjects(props, options == ACADIndexerOptions.FullContents, tr);
                }
                // The status code's numeric value is the option's position plus one:
                // FileProperties (0) gives 1, DeepIndex (1) gives 2, FullContents (2) gives 3.
                status = new IndexStatus((IndexStatus.IndexStatusCode)((int)options + 1), new List<System.Exception>());
            }
            catch (System.Exception ex)
            {
                status = new IndexStatus(IndexStatus.IndexStatusCode.Failed, new List<System.Exception> { ex });
            }
            // The list is returned on failure too and then holds whatever was added before the
            // exception.
            return props;
        }

        /// <summary>
        /// Units is always empty; weight is passed as given: 0 to 3 for the file's own facts, 10 to
        /// 14 for the drawing counts, small ranks per object group.
        /// </summary>
        private static IndexObjectProperty Prop(string id, string set, string name, string type, string category, object value, int weight)
        {
            return new IndexObjectProperty
            {
                Id = id, Moniker = Util.BuildMonikerString(set, name, type), DisplayName = name, Category = category,
                Units = "", Value = value, Weight = weight, PropProperties = new IndexPropertyProperties(),
            };
        }

        private void AddFileProperties(List<IndexObjectProperty> props, string filePath, Transaction tr)
        {
            var file = new FileInfo(filePath);
            string set = PropertyDefConstants.PROPERTYPROVIDER_PROPERTYSETID;
            props.Add(Prop("", set, PropertyDefConstants.PROPERTYPROVIDER_NAME_PROPNAME, PropertyDefConstants.PROPERTYDATATYPE_NVARCHAR, "General", file.Name, 0));
            props.Add(Prop("", set, PropertyDefConstants.PROPERTYPROVIDER_CREATEDATE_PROPNAME, PropertyDefConstants.PROPERTYDATATYPE_DATETIME, "General", file.CreationTimeUtc, 1));
            props.Add(Prop("", set, PropertyDefConstants.PROPERTYPROVIDER_FILESIZE_PROPNAME, PropertyDefConstants.PROPERTYDATATYPE_INT, "General", file.Length, 2));
            props.Add(Prop("", set, PropertyDefConstants.PROPERTYPROVIDER_LASTWRITE_PROPNAME, PropertyDefConstants.PROPERTYDATATYPE_DATETIME, "General", file.LastWriteTimeUtc, 3));

            // Counting example: model space with 5 entities, an empty paper space layout and one
            // block definition with 3 entities give blocks 1 and entities 8.
            int layers = 0, blocks = 0, xrefs = 0, entities = 0;
            foreach (ObjectId id in (SymbolTable)tr.GetObject(m_db.LayerTableId, OpenMode.ForRead))
                layers++;
            foreach (ObjectId id in (SymbolTable)tr.GetObject(m_db.BlockTableId, OpenMode.ForRead))
            {
                var block = (BlockTableRecord)tr.GetObject(id, OpenMode.ForRead);
                // Xref records count as external references only, layout records (model and paper
                // space) count as neither, but the entities of every record are counted.
                if (block.IsFromExternalReference)
                    xrefs++;
                else if (!block.IsLayout)
                    blocks++;
                foreach (ObjectId entity in block)
                    entities++;
            }
            props.Add(Prop("", "Drawing", "Layers", PropertyDefConstants.PROPERTYDATATYPE_INT, "Drawing", layers, 10));
            props.Add(Prop("", "Drawing", "Blocks", PropertyDefConstants.PROPERTYDATATYPE_INT, "Drawing", blocks, 11));
            props.Add(Prop("", "Drawing", "External References", PropertyDefConstants.PROPERTYDATATYPE_INT, "Drawing", xrefs, 12));
            props.Add(Prop("", "Drawing", "Entities", PropertyDefConstants.PROPERTYDATATYPE_INT, "Drawing", entities, 13));
            // The value is the name of the drawing's insertion-units enum member.
            props.Add(Prop("", "Drawing", "Units", PropertyDefConstants.PROPERTYDATATYPE_NVARCHAR, "Drawing", m_db.Insunits.ToString(), 14));
        }

        /// <summary>The layers, the blocks and the entities of every block; for the full contents, their names and texts only.</summary>
        private void AddObjects(List<IndexObjectProperty> props, bool textsOnly, Transaction tr)
        {
            foreach (ObjectId id in (SymbolTable)tr.GetObject(m_db.LayerTableId, OpenMode.ForRead))
            {
                var layer = (LayerTableRecord)tr.GetObject(id, OpenMode.ForRead);
                // In full-contents mode AddObject adds only the layer name and returns false, so
                // the layer flags are skipped.
                if (!AddObject(props, textsOnly, layer, layer.Name, "", "LayerTableRecord"))
                    continue;
                string handle = layer.Handle.ToString();
                // The flags are stored as booleans; On is the inverse of IsOff.
                props.Add(Prop(handle, "General", "On", PropertyDefConstants.PROPERTYDATATYPE_INT, "General", !layer.IsOff, 1));
                props.Add(Prop(handle, "General", "Frozen", PropertyDefConstants.PROPERTYDATATYPE_INT, "General", layer.IsFrozen, 2));
                props.Add(Prop(handle, "General", "Locked", PropertyDefConstants.PROPERTYDATATYPE_INT, "General", layer.IsLocked, 3));
            }
            foreach (ObjectId id in (SymbolTable)tr.GetObject(m_db.BlockTableId, OpenMode.ForRead))
            {
                var block = (BlockTableRecord)tr.GetObject(id, OpenMode.ForRead);
                // Layout records get no group of their own, but their entities are still read
                // below; the xref path properties are added only for xrefs when more than texts
                // are asked for.
                if (!block.IsLayout && AddObject(props, textsOnly, block, block.Name, "", block.IsFromExternalReference ? "BlockTableRecord_Xref" : "BlockTableRecord")
                    && block.IsFromExternalReference)
                {
                    // Without host services the search is skipped and Found At is stored as an
                    // empty string.
                    string found = m_hostService == null ? null : m_hostService.FindFile(block.PathName, m_db, FindFileHint.XRefDrawing);
                    props.Add(Prop(block.Handle.ToString(), "Xref", "Path", PropertyDefConstants.PROPERTYDATATYPE_NVARCHAR, "Xref", block.PathName, 1));
                    props.Add(Prop(block.Handle.ToString(), "Xref", "Found At", PropertyDefConstants.PROPERTYDATATYPE_NVARCHAR, "Xref", found ?? "", 2));
                }
                foreach (ObjectId entityId in block)
                {
                    var entity = (Entity)tr.GetObject(entityId, OpenMode.ForRead);
                    string type = entity.GetRXClass().Name;
                    if (type.StartsWith("AcDb", StringComparison.Ordinal))
                        type = type.Substring(4);   // the class name without its library prefix: Line, Circle, BlockReference
                    var reference = entity as BlockReference;
                    // A block reference is named by its block's name, any other entity by its
                    // class name; the parent is the handle of the block record that holds it.
                    if (!AddObject(props, textsOnly, entity, reference != null ? reference.Name : type, block.Handle.ToString(), type))
                        continue;
                    string handle = entity.Handle.ToString();
                    props.Add(Prop(handle, "General", "Layer", PropertyDefConstants.PROPERTYDATATYPE_NVARCHAR, "General", entity.Layer, 1));
                    props.Add(Prop(handle, "General", "Color", PropertyDefConstants.PROPERTYDATATYPE_NVARCHAR, "General", entity.Color.ToString(), 2));
                    props.Add(Prop(handle, "General", "Linetype", PropertyDefConstants.PROPERTYDATATYPE_NVARCHAR, "General", entity.Linetype, 3));
                }
            }
        }

        /// <summary>The object's name, parent, handle and class; false when only the texts are asked for (its name is added as one).</summary>
        private static bool AddObject(List<IndexObjectProperty> props, bool textsOnly, DBObject obj, string name, string parent, string type)
        {
            string handle = obj.Handle.ToString();
            // Every property added here belongs to the deep-index set and the General category.
            string set = PropertyDefConstants.DEEPINDEX_PROPERTYSETID, nvarchar = PropertyDefConstants.PROPERTYDATATYPE_NVARCHAR;
            props.Add(Prop(handle, set, PropertyDefConstants.DEEPINDEX_NAME_PROPNAME, nvarchar, "General", name, 0));
            // The name alone serves as the object's text for the full contents.
            if (textsOnly)
                return false;
            props.Add(Prop(handle, set, PropertyDefConstants.DEEPINDEX_PARENT_PROPNAME, nvarchar, "General", parent, 0));
            props.Add(Prop(handle, set, PropertyDefConstants.DEEPINDEX_ACDBHANDLE_PROPNAME, nvarchar, "General", handle, 0));
            // The subclass is the type in lower case with an acdb prefix: type Line gives
            // acdbline, LayerTableRecord gives acdblayertablerecord.
            props.Add(Prop(handle, set, PropertyDefConstants.DEEPINDEX_SUBCLASS_PROPNAME, nvarchar, "General", "acdb" + type.ToLowerInvariant(), 0));
            props.Add(Prop(handle, set, PropertyDefConstants.DEEPINDEX_SUBCLASSDISPLAY_PROPNAME, nvarchar, "General", type, 0));
            return true;
        }
    }
}
