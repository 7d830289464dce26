// Stand-in for the CAD system: where a hatch pattern comes from.
namespace Autodesk.AutoCAD.DatabaseServices
{
    public enum HatchPatternType
    {
        UserDefined = 0,
        PreDefined = 1,
        CustomDefined = 2,
        ISO = 3,
    }
}
