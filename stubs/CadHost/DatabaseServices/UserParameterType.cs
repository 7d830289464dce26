// Stand-in for the CAD system: the types of a block user parameter.
namespace Autodesk.AutoCAD.DatabaseServices
{
    public enum UserParameterType
    {
        Real,
        Distance,
        Area,
        Volume,
        Angle,
        Integer,
        YesNo,
        String,
        X,
        Y,
    }
}
