// Stand-in for the CAD system: the handler of an extraction's progress.
namespace Autodesk.AutoCAD.DataExtraction
{
    public delegate void DxProgressHandler(object sender, DxProgressEventArgs e);
}
