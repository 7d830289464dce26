// Stand-in for the CAD system: an open drawing with its database and its command-line editor.
using System.IO;
using Autodesk.AutoCAD.DatabaseServices;
using Autodesk.AutoCAD.EditorInput;

namespace Autodesk.AutoCAD.ApplicationServices
{
    public sealed class Document
    {
        internal Document(string name, Database database, Editor editor, bool isReadOnly)
        {
            Name = name;
            Database = database;
            Editor = editor;
            IsReadOnly = isReadOnly;
        }

        public string Name { get; }

        public Database Database { get; }

        public Editor Editor { get; }

        public Autodesk.AutoCAD.Windows.Window Window => new Autodesk.AutoCAD.Windows.Window(Name);

        public TransactionManager TransactionManager => Database.TransactionManager;

        /// <summary>
        /// Puts the text on the command line as if typed. The stand-in runs only the commands of its own
        /// command line, so the text is shown there and not run.
        /// </summary>
        public void SendStringToExecute(string command, bool activate, bool wrapUpInactiveDoc, bool echoCommand)
        {
            Editor.WriteMessage("\nCommand: " + command + "\n");
        }

        /// <summary>Raised when a command ends, fails or is cancelled; the stand-in runs no commands of the host's own.</summary>
        public event CommandEventHandler CommandEnded;

        public event CommandEventHandler CommandFailed;

        public event CommandEventHandler CommandCancelled;

        internal void OnCommandEnded(string command) => CommandEnded?.Invoke(this, new CommandEventArgs(command));

        internal void OnCommandFailed(string command) => CommandFailed?.Invoke(this, new CommandEventArgs(command));

        internal void OnCommandCancelled(string command) => CommandCancelled?.Invoke(this, new CommandEventArgs(command));

        public DocumentLock LockDocument()
        {
            return new DocumentLock();
        }

        /// <summary>True when the drawing was opened from a file that may not be written.</summary>
        public bool IsReadOnly { get; }
    }
}
