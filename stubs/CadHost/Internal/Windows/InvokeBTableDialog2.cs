// Stand-in for the CAD system: the callback that opens the dialog of a block properties table already open; it returns the chosen row.
namespace Autodesk.AutoCAD.Internal.Windows
{
    public delegate int InvokeBTableDialog2(Autodesk.AutoCAD.DatabaseServices.BlockPropertiesTable table, int activeRow);
}
