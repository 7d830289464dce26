// Stand-in for the CAD system: the host's images: its application icon is the system's.
namespace Autodesk.AutoCAD.Windows
{
    public static class Visuals
    {
        public static System.Drawing.Icon ApplicationIcon => System.Drawing.SystemIcons.Application;
    }
}
