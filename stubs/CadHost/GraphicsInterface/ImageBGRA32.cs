// Stand-in for the CAD system: an image in the graphics system's pixel layout (blue, green, red, alpha).
namespace Autodesk.AutoCAD.GraphicsInterface
{
    public class ImageBGRA32
    {
        internal ImageBGRA32(int width, int height)
        {
            Width = width;
            Height = height;
        }

        public int Width { get; }

        public int Height { get; }
    }
}
