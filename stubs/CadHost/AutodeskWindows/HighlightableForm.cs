// Stand-in for the CAD system's windows library: a dialog whose controls the host can point out to the
// user (highlight); the stand-in has nothing to point out: a plain form.
using System.Windows.Forms;

namespace Autodesk.Windows.Palettes.Highlight
{
    public class HighlightableForm : Form
    {
    }
}
