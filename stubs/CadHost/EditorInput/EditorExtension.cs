// Stand-in for the CAD system: lets a modal dialog hand the editor to the user for a while (a zoom from
// the dialog, say): the dialog is hidden until the returned object is disposed.
using System;
using System.Windows.Forms;

namespace Autodesk.AutoCAD.EditorInput
{
    public static class EditorExtension
    {
        public static IDisposable StartUserInteraction(Editor editor, Control modalForm)
        {
            Form form = modalForm.FindForm();
            form?.Hide();
            return new Interaction(form);
        }

        private sealed class Interaction : IDisposable
        {
            private readonly Form form;

            public Interaction(Form form)
            {
                this.form = form;
            }

            public void Dispose()
            {
                form?.Show();
            }
        }
    }
}
