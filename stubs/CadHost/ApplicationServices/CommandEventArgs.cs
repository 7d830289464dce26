// Stand-in for the CAD system: the command that a document's command event is about.
namespace Autodesk.AutoCAD.ApplicationServices
{
    public sealed class CommandEventArgs : System.EventArgs
    {
        internal CommandEventArgs(string globalCommandName)
        {
            GlobalCommandName = globalCommandName;
        }

        /// <summary>The command's global name, in upper case, without its leading underscore.</summary>
        public string GlobalCommandName { get; }
    }
}
