// Stand-in for the CAD system: internal utilities that the plug-ins call.
using Autodesk.AutoCAD.DatabaseServices;

namespace Autodesk.AutoCAD.Internal
{
    public static class Utils
    {
        /// <summary>Deletes the drawing's dimensional constraints; the stand-in's drawings hold none, so there is nothing to delete.</summary>
        public static void DeleteDimConstraints(Database db, bool bDeleteAll)
        {
        }
    }
}
