// Stand-in for the DevExpress WinForms control library (not served by any registry): plain WinForms behaviour, called members only.
using System.Drawing;

namespace DevExpress.Utils.Drawing
{
    /// <summary>Where and on what an object painter draws.</summary>
    public class StyleObjectInfoArgs
    {
        public StyleObjectInfoArgs(GraphicsCache cache)
        {
            Cache = cache;
        }

        public GraphicsCache Cache { get; private set; }

        public Rectangle Bounds { get; set; }
    }
}
