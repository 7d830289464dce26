// Stand-in for the CAD system: a camera glyph.
namespace Autodesk.AutoCAD.DatabaseServices
{
    public class Camera : Entity
    {
    }
}
