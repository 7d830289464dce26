// Stand-in for the CAD system: an image of 32-bit pixels.

namespace Autodesk.AutoCAD.GraphicsInterface
{
    public class ImageBGRA32
    {
        public ImageBGRA32(int width, int height)
        {
            Width = width;
            Height = height;
        }

        public int Width { get; }

        public int Height { get; }
    }
}
