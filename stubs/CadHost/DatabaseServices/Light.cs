// Stand-in for the CAD system: a light.
namespace Autodesk.AutoCAD.DatabaseServices
{
    public class Light : Entity
    {
    }
}
