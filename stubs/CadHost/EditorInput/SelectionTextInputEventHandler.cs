// Stand-in for the CAD system: the handler of text typed at a selection prompt.
namespace Autodesk.AutoCAD.EditorInput
{
    public delegate void SelectionTextInputEventHandler(object sender, SelectionTextInputEventArgs e);
}
