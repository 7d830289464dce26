// Stand-in for the CAD system: the handler of the rollover highlight.
namespace Autodesk.AutoCAD.EditorInput
{
    public delegate void RolloverEventHandler(object sender, RolloverEventArgs e);
}
