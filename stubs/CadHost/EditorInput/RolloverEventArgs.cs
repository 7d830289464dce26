// Stand-in for the CAD system: the entity under the cursor (picked) and the one to highlight, which a
// handler may change. The stand-in raises it for each entity picked on the command line.
using Autodesk.AutoCAD.DatabaseServices;

namespace Autodesk.AutoCAD.EditorInput
{
    public sealed class RolloverEventArgs : System.EventArgs
    {
        internal RolloverEventArgs(FullSubentityPath picked)
        {
            Picked = picked;
            Highlighted = picked;
        }

        public FullSubentityPath Picked { get; }

        public FullSubentityPath Highlighted { get; set; }
    }
}
