// Stand-in for the CAD system: an entity's line weight in hundredths of a millimetre, or where it comes from.
namespace Autodesk.AutoCAD.DatabaseServices
{
    public enum LineWeight
    {
        ByLineWeightDefault = -3,
        ByBlock = -2,
        ByLayer = -1,
        LineWeight000 = 0,
        LineWeight025 = 25,
        LineWeight050 = 50,
        LineWeight100 = 100,
    }
}
