// Stand-in for the CAD system: the block editor's callback that opens a block properties table's dialog.
namespace Autodesk.AutoCAD.Internal.Windows
{
    public delegate bool InvokeBTableDialog(Autodesk.AutoCAD.DatabaseServices.ObjectId tableId);
}
