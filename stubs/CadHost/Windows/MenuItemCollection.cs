// Stand-in for the CAD system: the items of a context menu.
using System.Collections.Generic;

namespace Autodesk.AutoCAD.Windows
{
    public sealed class MenuItemCollection : List<MenuItem>
    {
    }
}
