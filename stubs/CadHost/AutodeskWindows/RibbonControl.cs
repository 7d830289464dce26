// Stand-in for the CAD system: the ribbon, its tabs and their panels (the host's WPF ribbon library).
using System.Collections.Generic;
using System.Linq;

namespace Autodesk.Windows
{
    public class RibbonControl
    {
        public List<RibbonTab> Tabs { get; } = new List<RibbonTab>();

        public RibbonTab ActiveTab => Tabs.FirstOrDefault(t => t.IsActive);

        /// <summary>The panel whose source has the id, on any tab (or the active one only).</summary>
        public RibbonPanel FindPanel(string id, bool searchActiveTabOnly)
        {
            return Tabs.Where(t => !searchActiveTabOnly || t.IsActive).SelectMany(t => t.Panels).FirstOrDefault(p => p.Source?.Id == id);
        }
    }
}
