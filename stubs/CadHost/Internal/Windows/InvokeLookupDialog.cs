// Stand-in for the CAD system: the block editor's callback that opens a lookup action's table dialog.
namespace Autodesk.AutoCAD.Internal.Windows
{
    public delegate bool InvokeLookupDialog(Autodesk.AutoCAD.DatabaseServices.ObjectId lookupActionId);
}
