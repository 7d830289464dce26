// Stand-in for the CAD system's user interface library: an image of the host's resources; the stand-in holds none and gives a blank one.
using System;
using System.Drawing;

namespace Autodesk.Windows.Forms
{
    public static class AdaptiveImage
    {
        public static Bitmap Bitmap(Uri uri)
        {
            return new Bitmap(16, 16);
        }
    }
}
