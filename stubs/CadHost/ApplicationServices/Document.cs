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

        /// <summary>True when the drawing was opened from a file that may not be written.</summary>
        public bool IsReadOnly { get; }
    
        /// <summary>Locks the drawing for a command that runs in the session's context (nothing else runs here).</summary>
        public DocumentLock LockDocument() => new DocumentLock(this);
}
}
