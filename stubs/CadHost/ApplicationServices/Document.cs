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

        public DocumentLock LockDocument()
        {
            return new DocumentLock();
        }

        /// <summary>Closes the document without saving; the one opened before it is active again.</summary>
        public void CloseAndDiscard()
        {
            Autodesk.AutoCAD.ApplicationServices.Core.Application.DocumentManager.Close(this);
        }

        public event CommandEventHandler CommandWillStart;

        public event CommandEventHandler CommandEnded;

        /// <summary>The host tells the listeners that a command starts, or has ended.</summary>
        internal void OnCommand(string globalCommandName, bool ended)
        {
            (ended ? CommandEnded : CommandWillStart)?.Invoke(this, new CommandEventArgs(globalCommandName.ToUpperInvariant()));
        }
    }
}
