// Stand-in for the CAD system: how a data link update treats the cells' formats.
namespace Autodesk.AutoCAD.DatabaseServices
{
    [System.Flags]
    public enum UpdateOption
    {
        None = 0,
        SkipFormat = 0x20000
    }
}
