// Stand-in for the CAD system: the vertex data of a mesh or shell.

namespace Autodesk.AutoCAD.GraphicsInterface
{
    public class VertexData
    {
    }
}
