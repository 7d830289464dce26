// Stand-in for the CAD system: a release number of customization files and the file version it is compatible with.
namespace Autodesk.AutoCAD.Customization
{
    public class Revision
    {
        public Revision(int major, int minor, int build) { }

        /// <summary>The stand-in knows one customization file version.</summary>
        public Version Compatibility => Version.Watt2026;
    }
}
