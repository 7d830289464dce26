// Stand-in for the CAD system: what a proxy object keeps of its graphics.
namespace Autodesk.AutoCAD.DatabaseServices
{
    public enum GraphicsMetafileType
    {
        NoMetafile = 0,
        BoundingBox = 1,
        FullGraphics = 2,
    }
}
