// Stand-in for the CAD system: where an image comes from.

namespace Autodesk.AutoCAD.GraphicsInterface
{
    public enum ImageSource
    {
        FromDwg = 0,
        FromOleObject = 1,
        FromRender = 2,
    }
}
