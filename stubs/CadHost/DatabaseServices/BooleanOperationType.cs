// Stand-in for the CAD system: the ways two solids combine (the stand-in has intersection only).
namespace Autodesk.AutoCAD.DatabaseServices
{
    public enum BooleanOperationType
    {
        BoolIntersect = 1
    }
}
