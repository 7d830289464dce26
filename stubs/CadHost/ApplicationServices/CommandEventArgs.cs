// Stand-in for the CAD system: the command that a document's command event is about.
using System;

namespace Autodesk.AutoCAD.ApplicationServices
{
    public sealed class CommandEventArgs : EventArgs
    {
        internal CommandEventArgs(string globalCommandName)
        {
            GlobalCommandName = globalCommandName;
        }

        public string GlobalCommandName { get; }
    }
}
