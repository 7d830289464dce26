// Stand-in for the CAD system: the version a drawing is saved in (the stand-in has one form).
namespace Autodesk.AutoCAD.DatabaseServices
{
    public enum DwgVersion
    {
        Current = 36,
    }
}
