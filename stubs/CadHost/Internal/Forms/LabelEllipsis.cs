// Stand-in for the CAD system: its label control that ends a text too long for it with an ellipsis.
namespace Autodesk.AutoCAD.Internal.Forms
{
    public class LabelEllipsis : System.Windows.Forms.Label
    {
        public LabelEllipsis()
        {
            AutoEllipsis = true;
        }
    }
}
