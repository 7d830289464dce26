// Stand-in for the CAD system: the path to an entity through the block references that hold it,
// outermost first.
namespace Autodesk.AutoCAD.DatabaseServices
{
    public struct FullSubentityPath
    {
        private readonly ObjectId[] ids;

        public SubentityId SubentId { get; }

        public FullSubentityPath(ObjectId[] objectIds, SubentityId subentId)
        {
            ids = (ObjectId[])objectIds.Clone();
            SubentId = subentId;
        }

        public ObjectId[] GetObjectIds()
        {
            return (ObjectId[])(ids ?? new ObjectId[0]).Clone();
        }
    }
}
