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

        public event CommandEventHandler CommandEnded;

        public event CommandEventHandler CommandCancelled;

        public event CommandEventHandler CommandFailed;

        /// <summary>
        /// Puts the text on the command line as if typed. The stand-in runs the host's own commands that
        /// plug-ins send (see CadHost.SentCommands), with their command events; any other text is shown
        /// there and not run.
        /// </summary>
        public void SendStringToExecute(string command, bool activate, bool wrapUpInactiveDoc, bool echoCommand)
        {
            Editor.WriteMessage("\nCommand: " + command + "\n");
            CadHost.SentCommands.Run(this, command);
        }

        /// <summary>Raises the event of the command's end: 0 ended, 1 cancelled, 2 failed.</summary>
        internal void OnCommandDone(string globalCommandName, int outcome)
        {
            var e = new CommandEventArgs(globalCommandName);
            (outcome == 0 ? CommandEnded : outcome == 1 ? CommandCancelled : CommandFailed)?.Invoke(this, e);
        }

        /// <summary>True when the drawing was opened from a file that may not be written.</summary>
        public bool IsReadOnly { get; private set; }

        public DocumentLock LockDocument()
        {
            return new DocumentLock();
        }

        /// <summary>Closes the document without saving; the one opened before it is active again.</summary>
        public void CloseAndDiscard()
        {
            Autodesk.AutoCAD.ApplicationServices.Core.Application.DocumentManager.Close(this);
        }

        private readonly System.Collections.Generic.Stack<object> dbmods = new System.Collections.Generic.Stack<object>();

        /// <summary>Keeps the drawing's modified flags (DBMOD) until PopDbmod puts them back.</summary>
        public void PushDbmod()
        {
            dbmods.Push(Database.GetSystemVariable("DBMOD"));
        }

        public void PopDbmod()
        {
            Database.SetSystemVariable("DBMOD", dbmods.Pop());
        }

        /// <summary>Makes the open drawing read-only (it can no longer be saved to its file).</summary>
        public void DowngradeDocOpen(bool bPromptForSave)
        {
            IsReadOnly = true;
            Editor.WriteMessage("\n[" + Name + " is read-only]");
        }

        public event CommandEventHandler CommandWillStart;

        /// <summary>The host tells the listeners that a command starts (OnCommandDone, that it has ended).</summary>
        internal void OnCommandWillStart(string globalCommandName)
        {
            CommandWillStart?.Invoke(this, new CommandEventArgs(globalCommandName));
        }
    }
}
