// Stand-in for the CAD system: the host's reserved names (such as the cell style of a data link's cells).
namespace Autodesk.AutoCAD.DatabaseServices
{
    public enum ReservedStringEnumType
    {
        DataLinkCell = 23
    }
}
