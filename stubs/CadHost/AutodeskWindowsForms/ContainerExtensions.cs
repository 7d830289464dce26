// Stand-in for the CAD system's user interface library: what a form does when WinForms scales it (the stand-in has nothing more to scale).
using System.Drawing;
using System.Windows.Forms;

namespace Autodesk.Windows.Forms
{
    public static class ContainerExtensions
    {
        public static void OnScaleControl(this ContainerControl control, SizeF factor)
        {
        }
    }
}
