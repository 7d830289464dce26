// Stand-in for the CAD system: how a rotated dimension follows its geometry.
namespace Autodesk.AutoCAD.DatabaseServices
{
    public enum DimensionAssociationRotatedDimType
    {
        Unknown = 0,
        Parallel = 1,
        Perpendicular = 2,
    }
}
