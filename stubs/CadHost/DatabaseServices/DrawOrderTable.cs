// Stand-in for the CAD system: the draw order of a block's entities (its entity order).
namespace Autodesk.AutoCAD.DatabaseServices
{
    public class DrawOrderTable : DBObject
    {
        internal ObjectId Block { get; set; }

        public ObjectIdCollection GetFullDrawOrder(byte honorSortentsMask)
        {
            var ids = new ObjectIdCollection();
            foreach (ObjectId id in (BlockTableRecord)Database.GetObject(Block))
                ids.Add(id);
            return ids;
        }

        /// <summary>Gives the entities the order of the list, in the places that they take among the block's entities.</summary>
        public void SetRelativeDrawOrder(ObjectIdCollection entityIds)
        {
            ((BlockTableRecord)Database.GetObject(Block)).SortRelative(entityIds);
        }
    }
}
