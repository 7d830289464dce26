// Stand-in for the CAD system: the attributes of a block reference.
using System.Collections.Generic;

namespace Autodesk.AutoCAD.DatabaseServices
{
    public sealed class AttributeCollection : List<ObjectId>
    {
    }
}
