// Stand-in for the CAD system's user interface library: a WinForms scale factor as a ScaleFactor2D.
using System.Drawing;

namespace Autodesk.Windows.Forms
{
    public static class ScaleFactorExtensions
    {
        public static Autodesk.Windows.ScaleFactor2D ToScaleFactor2D(this SizeF factor)
        {
            return new Autodesk.Windows.ScaleFactor2D(factor.Width, factor.Height);
        }
    }
}
