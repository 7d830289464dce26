// Stand-in for the CAD system: the handler of an extraction's error on a drawing.
namespace Autodesk.AutoCAD.DataExtraction
{
    public delegate void DxErrorHandler(object sender, DxErrorEventArgs e);
}
