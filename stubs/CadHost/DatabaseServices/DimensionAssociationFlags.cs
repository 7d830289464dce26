// Stand-in for the CAD system: the points of a dimension that are associated with geometry.
namespace Autodesk.AutoCAD.DatabaseServices
{
    [System.Flags]
    public enum DimensionAssociationFlags
    {
        FirstPoint = 1,
        SecondPoint = 2,
        ThirdPoint = 4,
        FourthPoint = 8,
    }
}
