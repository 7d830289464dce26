// Stand-in for the CAD system: its usage statistics, which are off here (nothing is logged).
namespace Autodesk.AutoCAD.Internal
{
    public class CipUtils
    {
        private static readonly CipUtils instance = new CipUtils();

        public static CipUtils Instance()
        {
            return instance;
        }

        public bool IsOperational()
        {
            return false;
        }

        public void LogRibbonItemCommandExecute(string command, string tabName, string panelName, bool contextual, int dockState, string extra)
        {
        }
    }
}
