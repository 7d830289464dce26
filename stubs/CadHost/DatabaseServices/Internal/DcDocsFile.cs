// Stand-in for the CAD system: its test for a drawing opened from the cloud drive's own document
// source (a ".dcdocs" file); the stand-in opens drawings from plain files only.
namespace Autodesk.AutoCAD.DatabaseServices.Internal
{
    public static class DcDocsFile
    {
        public static bool isDCDOCSFileSource(string path)
        {
            return path != null && path.EndsWith(".dcdocs", System.StringComparison.OrdinalIgnoreCase);
        }
    }
}
