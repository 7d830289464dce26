// Stand-in for the CAD system: what a clone does with a record whose name is taken.
namespace Autodesk.AutoCAD.DatabaseServices
{
    public enum DuplicateRecordCloning
    {
        Ignore = 1,
        Replace = 2,
    }
}
