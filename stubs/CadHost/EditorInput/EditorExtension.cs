// Stand-in for the CAD system: hands the command line to the user while a dialog waits; there is no
// screen, so nothing changes.
using System;
using System.Windows.Forms;

namespace Autodesk.AutoCAD.EditorInput
{
    public static class EditorExtension
    {
        public static IDisposable StartUserInteraction(Editor editor, Control modalForm)
        {
            return new Interaction();
        }

        private sealed class Interaction : IDisposable
        {
            public void Dispose()
            {
            }
        }
    }
}
