// Stand-in for the CAD system: the host's user interface components that plug-ins reach: the
// InfoCenter toolbar and its balloons, made anew for each run of the host (Start).
using Autodesk.Internal.InfoCenter;
using Autodesk.Private.InfoCenter;

namespace Autodesk.Windows
{
    public static class ComponentManager
    {
        public static InfoCenterToolBar InfoCenterToolBar { get; private set; }

        public static PaletteMgr InfoCenterPaletteManager { get; private set; }

        internal static void Start()
        {
            InfoCenterToolBar = new InfoCenterToolBar();
            InfoCenterPaletteManager = new PaletteMgr();
        }
    }
}
