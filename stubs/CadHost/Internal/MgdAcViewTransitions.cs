// Stand-in for the CAD system: the view-transition settings, kept in the system variables of the
// active drawing: VTENABLE (1 = 2D pan and zoom, 2 = 3D view changes, 4 = during scripts),
// VTDURATION (milliseconds) and VTFPS (frames per second).
using Autodesk.AutoCAD.DatabaseServices;

namespace Autodesk.AutoCAD.Internal
{
    public static class MgdAcViewTransitions
    {
        private static Autodesk.AutoCAD.DatabaseServices.Database Db => Autodesk.AutoCAD.ApplicationServices.Core.Application.DocumentManager.MdiActiveDocument.Database;

        public static void GetSettings(ref bool enable2d, ref bool enable3d, ref bool enableDuringScripts, ref uint timeMs, ref double fps)
        {
            int flags = (short)Db.GetSystemVariable("VTENABLE");
            enable2d = (flags & 1) != 0;
            enable3d = (flags & 2) != 0;
            enableDuringScripts = (flags & 4) != 0;
            timeMs = (uint)(short)Db.GetSystemVariable("VTDURATION");
            fps = (double)Db.GetSystemVariable("VTFPS");
        }

        public static void SetSettings(bool enable2d, bool enable3d, bool enableDuringScripts, uint timeMs, double fps)
        {
            Db.SetSystemVariable("VTENABLE", (enable2d ? 1 : 0) | (enable3d ? 2 : 0) | (enableDuringScripts ? 4 : 0));
            Db.SetSystemVariable("VTDURATION", timeMs);
            Db.SetSystemVariable("VTFPS", fps);
        }
    }
}
