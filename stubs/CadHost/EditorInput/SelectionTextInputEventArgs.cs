// Stand-in for the CAD system: text typed at a selection prompt (a keyword or unknown input); the
// handler may add objects to the selection or set the message shown for it.
using System.Collections.Generic;
using Autodesk.AutoCAD.DatabaseServices;

namespace Autodesk.AutoCAD.EditorInput
{
    public sealed class SelectionTextInputEventArgs : System.EventArgs
    {
        internal SelectionTextInputEventArgs(string input)
        {
            Input = input;
        }

        public string Input { get; }

        internal List<ObjectId> Added { get; } = new List<ObjectId>();

        internal string ErrorMessage { get; private set; }

        public void AddObjects(ObjectId[] ids)
        {
            Added.AddRange(ids);
        }

        public void SetErrorMessage(string errorMessage)
        {
            ErrorMessage = errorMessage;
        }
    }
}
