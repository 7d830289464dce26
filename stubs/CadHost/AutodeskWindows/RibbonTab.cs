// Stand-in for the CAD system: a tab of the ribbon (the host's WPF ribbon library).
using System.Collections.Generic;

namespace Autodesk.Windows
{
    public class RibbonTab
    {
        public string Title { get; set; }

        public bool IsActive { get; set; }

        public List<RibbonPanel> Panels { get; } = new List<RibbonPanel>();

        public event System.EventHandler Activated;

        public event System.EventHandler Deactivated;
    }
}
