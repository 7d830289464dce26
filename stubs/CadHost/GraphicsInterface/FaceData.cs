// Stand-in for the CAD system: the face data of a mesh or shell.

namespace Autodesk.AutoCAD.GraphicsInterface
{
    public class FaceData
    {
    }
}
