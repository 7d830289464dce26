// Stand-in for the CAD system: the older form of a data extraction template (.dxe); the stand-in
// reads it as it reads a .dxex.
namespace Autodesk.AutoCAD.DataExtraction
{
    public static class Template
    {
        public static string Extension()
        {
            return ".dxe";
        }
    }
}
