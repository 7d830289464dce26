// Stand-in for the CAD system: the handler of objects added to a selection.
namespace Autodesk.AutoCAD.EditorInput
{
    public delegate void SelectionAddedEventHandler(object sender, SelectionAddedEventArgs e);
}
