// Stand-in for the CAD system: the edge data of a mesh or shell.

namespace Autodesk.AutoCAD.GraphicsInterface
{
    public class EdgeData
    {
        private byte[] visibility;

        public void SetVisibility(byte[] value) => visibility = value;

        public byte[] GetVisibility() => visibility;
    }
}
