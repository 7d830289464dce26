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

        /// <summary>True when the drawing was opened from a file that may not be written.</summary>
        public bool IsReadOnly { get; }
    }
}
