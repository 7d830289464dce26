// Stand-in for the CAD system: the callback that opens a block properties table's dialog, new or not.
namespace Autodesk.AutoCAD.Internal.Windows
{
    public delegate bool InvokeBTableDialog3(Autodesk.AutoCAD.DatabaseServices.ObjectId tableId, bool bNew);
}
