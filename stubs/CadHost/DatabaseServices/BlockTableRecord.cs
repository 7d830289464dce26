// Stand-in for the CAD system: a block: model space or a block definition, which lists its entities.
// A block marked as an external reference holds the referenced drawing's entities in this drawing.
using System.Collections;
using System.Collections.Generic;
using System.Linq;

namespace Autodesk.AutoCAD.DatabaseServices
{
    public sealed class BlockTableRecord : SymbolTableRecord, IEnumerable<ObjectId>
    {
        public const string ModelSpace = "*Model_Space";

        public const string PaperSpace = "*Paper_Space";

        /// <summary>The file of an external reference.</summary>
        public string PathName { get; set; }

        /// <summary>An external reference's file: its path (a relative one from the folder of the drawing that holds it),
        /// else a file of its name beside that drawing.</summary>
        private string XrefFile
        {
            get
            {
                if (string.IsNullOrEmpty(PathName))
                    return null;
                string folder = System.IO.Path.GetDirectoryName(Database.Filename) ?? "";
                string named = System.IO.Path.Combine(folder, PathName), beside = System.IO.Path.Combine(folder, System.IO.Path.GetFileName(PathName));
                return System.IO.File.Exists(named) ? System.IO.Path.GetFullPath(named) : System.IO.File.Exists(beside) ? beside : null;
            }
        }

        public XrefStatus XrefStatus => !IsFromExternalReference ? XrefStatus.NotAnXref : XrefFile == null ? XrefStatus.FileNotFound : XrefStatus.Resolved;

        /// <summary>The referenced drawing, read from its file; none for a reference that isn't resolved.</summary>
        public Database GetXrefDatabase(bool includeUnresolved)
        {
            return XrefStatus == XrefStatus.Resolved ? Database.Read(XrefFile, new List<string>()) : null;
        }

        /// <summary>The layout of a space's block, else the null id.</summary>
        public ObjectId LayoutId { get; internal set; }

        public bool IsLayout => !LayoutId.IsNull;

        public bool IsAnonymous => Name != null && Name.StartsWith("*") && !IsLayout;

        public bool IsDependent => Name != null && Name.Contains("|");

        public Geometry.Point3d Origin { get; set; }

        private ObjectId drawOrderTable;

        /// <summary>The block's draw order (made when first asked for).</summary>
        public ObjectId DrawOrderTableId
        {
            get
            {
                if (drawOrderTable.IsNull)
                    drawOrderTable = Database.AddObject(new DrawOrderTable { Block = ObjectId, OwnerId = ObjectId }, 0);
                return drawOrderTable;
            }
        }

        public bool IsFromOverlayReference => false;

        public bool HasAttributeDefinitions => Entities.Any(id => Database.GetObject(id) is AttributeDefinition);

        public BlockTableRecord()
        {
        }

        /// <summary>Takes the entity into this block (from the block that held it).</summary>
        public void AssumeOwnershipOf(ObjectIdCollection entitiesToMove)
        {
            foreach (ObjectId id in entitiesToMove)
            {
                var e = (Entity)Database.GetObject(id);
                if (!e.OwnerId.IsNull)
                    ((BlockTableRecord)Database.GetObject(e.OwnerId)).Entities.Remove(id);
                e.OwnerId = ObjectId;
                Entities.Add(id);
            }
        }

        /// <summary>Puts the listed entities in the list's order, in the places that they take among the block's entities.</summary>
        internal void SortRelative(ObjectIdCollection ids)
        {
            var places = new List<int>();
            foreach (ObjectId id in ids)
                if (Entities.Contains(id))
                    places.Add(Entities.IndexOf(id));
            places.Sort();
            int i = 0;
            foreach (ObjectId id in ids)
                if (i < places.Count && Entities.Contains(id))
                    Entities[places[i++]] = id;
        }

        internal List<ObjectId> Entities { get; private set; } = new List<ObjectId>();

        public bool IsFromExternalReference { get; internal set; }

        /// <summary>Adds the entity to this block of the drawing.</summary>
        public ObjectId AppendEntity(Entity entity)
        {
            if (Database == null)
                throw new System.InvalidOperationException("eNoDatabase: the block is not in a drawing");
            entity.OwnerId = ObjectId;
            ObjectId id = Database.AddObject(entity, 0);
            Entities.Add(id);
            return id;
        }

        /// <summary>The block references (inserts) of this block anywhere in the drawing.</summary>
        public ObjectIdCollection GetBlockReferenceIds(bool directOnly, bool forceValidity)
        {
            var ids = new ObjectIdCollection();
            foreach (BlockReference r in Database.Objects.OfType<BlockReference>().Where(r => r.BlockTableRecord == ObjectId))
                ids.Add(r.ObjectId);
            return ids;
        }

        internal override void CopyCollections()
        {
            Entities = new List<ObjectId>(Entities);
        }

        public IEnumerator<ObjectId> GetEnumerator()
        {
            return Entities.GetEnumerator();
        }

        IEnumerator IEnumerable.GetEnumerator()
        {
            return GetEnumerator();
        }
    }
}
