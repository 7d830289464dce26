// Stand-in for the CAD system: the options of a data link.
namespace Autodesk.AutoCAD.DatabaseServices
{
    [System.Flags]
    public enum DataLinkOption
    {
        None = 0,
        Anonymous = 1
    }
}
