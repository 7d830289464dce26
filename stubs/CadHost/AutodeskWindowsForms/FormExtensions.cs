// Stand-in for the CAD system's user interface library: a form's automatic scaling.
using System.Windows.Forms;

namespace Autodesk.Windows.Forms
{
    public static class FormExtensions
    {
        public static void EnableDefaultAutoScale(this ContainerControl control, AutoScaleMode mode, bool enable)
        {
            if (enable)
                control.AutoScaleMode = mode;
        }
    }
}
