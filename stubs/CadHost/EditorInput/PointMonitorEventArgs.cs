// Stand-in for the CAD system: what lies under the cursor, and the tooltip that the monitors add.
namespace Autodesk.AutoCAD.EditorInput
{
    public sealed class PointMonitorEventArgs : System.EventArgs
    {
        internal PointMonitorEventArgs(InputPointContext context)
        {
            Context = context;
        }

        public InputPointContext Context { get; }

        internal string ToolTipText { get; private set; } = "";

        public void AppendToolTipText(string value)
        {
            ToolTipText += value;
        }
    }
}
