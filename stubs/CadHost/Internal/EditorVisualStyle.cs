// Stand-in for the CAD system: the visual style of the current viewport: always 2D wireframe here.
namespace Autodesk.AutoCAD.Internal
{
    public static class EditorVisualStyle
    {
        public static bool IsVS3dType => false;

        public static void setCvpVS2d()
        {
        }
    }
}
