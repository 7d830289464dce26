// Stand-in for the CAD system: a surface.
namespace Autodesk.AutoCAD.DatabaseServices
{
    public class Surface : Entity
    {
    }
}
