// Stand-in for the CAD system: a document's window; its title is the drawing's name.
namespace Autodesk.AutoCAD.Windows
{
    public class Window
    {
        internal Window(string text)
        {
            Text = text;
        }

        public string Text { get; }

        /// <summary>The stand-in's windows are not native: no handle.</summary>
        public System.IntPtr Handle => System.IntPtr.Zero;
    }
}
