// Stand-in for the CAD system: which way a data link update goes.
namespace Autodesk.AutoCAD.DatabaseServices
{
    public enum UpdateDirection
    {
        SourceToData = 1,
        DataToSource = 2
    }
}
