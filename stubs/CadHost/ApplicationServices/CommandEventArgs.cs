// Stand-in for the CAD system: the command that starts or has ended.
namespace Autodesk.AutoCAD.ApplicationServices
{
    public class CommandEventArgs : System.EventArgs
    {
        internal CommandEventArgs(string globalCommandName)
        {
            GlobalCommandName = globalCommandName;
        }

        public string GlobalCommandName { get; }
    }
}
