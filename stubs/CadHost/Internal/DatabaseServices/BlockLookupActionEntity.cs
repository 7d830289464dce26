// Stand-in for the CAD system: the entity that shows a lookup action in the block editor; Element is the action.
using Autodesk.AutoCAD.DatabaseServices;

namespace Autodesk.AutoCAD.Internal.DatabaseServices
{
    public class BlockLookupActionEntity : Entity
    {
        public ObjectId Element { get; internal set; }
    }
}
