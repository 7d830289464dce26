// Stand-in for the CAD system: the unit systems that the plug-ins pass around.
namespace Autodesk.AutoCAD.DatabaseServices
{
    public enum Unit
    {
        English,
        Metric
    }
}
