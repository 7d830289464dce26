// Stand-in for the CAD system: the versions of the drawing file.
namespace Autodesk.AutoCAD.DatabaseServices
{
    public enum DwgVersion
    {
        Current = 33,
    }
}
