// Stand-in for the CAD system: a workspace's reference to a ribbon tab of a menu group, with its panels.
using System.Collections.Generic;

namespace Autodesk.AutoCAD.Customization
{
    public class WSRibbonTabSourceReference
    {
        public string MenuGroup { get; set; }
        public string TabId { get; set; }
        public List<WSRibbonPanelSourceReference> PanelReferences { get; } = new List<WSRibbonPanelSourceReference>();
    }
}
